Partial Friend Class PrideTor
   ''' <summary>
   ''' Shared delimiter constants; Semi is the default separator for DataListUnique, both in its
   ''' field initializer and its constructor.
   ''' </summary>
   Friend Const Comma As String = ","
   Friend Const Semi As String = ";"
#Region "App"
   Friend Class App
      Friend Shared Function GetMajorVersion() As String
         Return My.Application.Info.Version.Major
      End Function
      ''' <summary>
      ''' Builds a dotted version from the running assembly. Both flags True give 4.2.1.0.
      ''' IncludeBuild alone gives 4.2.1. IncludeBuild False gives 4.2, whatever IncludeRevision is.
      ''' </summary>
      Friend Shared Function GetVersion(Optional IncludeBuild As Boolean = True,
                                        Optional IncludeRevision As Boolean = True) As String
         Dim ver As Version
         Try
            ver = My.Application.Info.Version
            If IncludeBuild Then
               If IncludeRevision Then
                  Return String.Format("{0}.{1}.{2}.{3}",
                                       ver.Major, ver.Minor, ver.Build, ver.Revision)
               Else
                  Return String.Format("{0}.{1}.{2}",
                                       ver.Major, ver.Minor, ver.Build)
               End If
            Else
               Return String.Format("{0}.{1}",
                                    ver.Major, ver.Minor)
            End If
         Catch
            ' Any failure while reading the version yields an empty string instead of an
            ' exception, so callers must allow for "".
            Return ""
         End Try
      End Function
      Friend Shared Function GetBitness() As String
         ' IntPtr.Size reflects the process, not the operating system: a 32-bit process on 64-bit
         ' Windows reports 4 and so "32-bit".
         Select Case IntPtr.Size
            Case 4
               Return "32-bit"
            Case 8
               Return "64-bit"
            Case Else
               Return ""
         End Select
      End Function
      Friend Shared Function GetUserName() As String
         ' The name comes from the VB ApplicationServices User object, so its form depends on the
         ' principal of the current thread.
         Dim myuser As New Microsoft.VisualBasic.ApplicationServices.User
         Return myuser.Name
      End Function
      Friend Shared Function InIDE() As Boolean
         Try
            ' True whenever any debugger is attached, including one attached later to a running
            ' process, not only when started from an IDE; a failure reading the flag counts as not
            ' attached.
            Return System.Diagnostics.Debugger.IsAttached
         Catch ex As Exception
            Return False
         End Try
      End Function
   End Class
#End Region
#Region "Convert"
   ''' <summary>
   ''' Stateless conversion helpers. ByteToHex and HexToByte undo each other, as do StringToByte and
   ''' ByteToString, which both use UTF-16 little-endian.
   ''' </summary>
   Friend Class Convert
      ''' <summary>
      ''' Maps True to 1 and False to 0.
      ''' </summary>
      Friend Shared Function Abs(value As Boolean) As Integer
         If value Then Return 1
         Return 0
      End Function
      ''' <summary>
      ''' Produces one two-digit uppercase hex string per byte, so {10, 255} becomes {"0A", "FF"};
      ''' Nothing yields an empty array rather than an exception.
      ''' </summary>
      Friend Shared Function ByteToHex(b As Byte()) As String()
         If b IsNot Nothing Then
            Dim hexValues(0 To b.Length - 1) As String
            For p As Integer = 0 To b.Length - 1
               hexValues(p) = Conversion.Hex(b(p))
               ' Hex drops leading zeros, so single digits are padded to keep every element two
               ' characters wide, e.g. 7 gives "07".
               If hexValues(p).Length = 1 Then hexValues(p) = "0" & hexValues(p)
            Next
            Return hexValues
         Else
            Return {}
         End If
      End Function
      Friend Shared Function ByteToString(b As Byte()) As String
         If b IsNot Nothing Then
            ' Decodes as UTF-16 little-endian, the inverse of StringToByte; Nothing gives an empty
            ' string.
            Return System.Text.Encoding.Unicode.GetString(b)
         Else
            Return ""
         End If
      End Function
      ''' <summary>
      ''' dt is text, not a Date: it is parsed under up to three cultures and rewritten in format,
      ''' by default day-first with 24-hour time.
      ''' </summary>
      Friend Shared Function DateTimeToString(dt As String,
                                              Optional format As String = "dd.MM.yyyy HH:mm") _
                                             As String
         Dim date1 As Date
         Dim lcidOK As Integer
         Dim fpOK As System.IFormatProvider
         ' The current culture's LCID decides which fallback cultures are still worth trying, so
         ' no culture is parsed twice.
         lcidOK = Globalization.CultureInfo.CurrentCulture.LCID
         fpOK = Globalization.CultureInfo.CurrentCulture.DateTimeFormat
         If Date.TryParse(dt, fpOK, Globalization.DateTimeStyles.None, date1) Then
            Return date1.ToString(format)
         Else
            ' Fallback to culture 1033 (en-US) only when it is not the current culture, whose
            ' attempt has just failed.
            If (lcidOK <> 1033) Then
               fpOK = New Globalization.CultureInfo(1033).DateTimeFormat
               If Date.TryParse(dt, fpOK, Globalization.DateTimeStyles.None, date1) Then
                  Return date1.ToString(format)
               End If
            End If
            ' Second fallback to culture 1031 (de-DE). Under en-US, a day-first string with dots
            ' fails the first attempt, skips the 1033 retry and parses here.
            If (lcidOK <> 1031) Then
               fpOK = New Globalization.CultureInfo(1031).DateTimeFormat
               If Date.TryParse(dt, fpOK, Globalization.DateTimeStyles.None, date1) Then
                  Return date1.ToString(format)
               Else
                  ' When every applicable culture fails, the original string is returned unchanged
                  ' rather than raising an error.
                  Return dt
               End If
            End If
            ' Reached only when the current culture is 1031, after both the own-culture and the
            ' 1033 attempts failed.
            Return dt
         End If
      End Function
      ''' <summary>
      ''' Tries three default-constructed encodings in a fixed order, UTF-32 first because the
      ''' UTF-16 preamble begins the UTF-32 one, and returns the first whose GetPreamble bytes
      ''' begin the data. An encoding with an empty preamble can never match
      ''' because of the length check below. Empty data returns Nothing.
      ''' </summary>
      Friend Shared Function DetectEncodingFromBom(data As Byte()) As System.Text.Encoding
         Dim encoding As System.Text.Encoding = Nothing
         If data.Length = 0 Then Return Nothing
         encoding = New System.Text.UTF32Encoding
         If DataStartsWithBom(data, encoding) Then Return encoding
         encoding = New System.Text.UnicodeEncoding
         If DataStartsWithBom(data, encoding) Then Return encoding
         encoding = New System.Text.UTF8Encoding
         If DataStartsWithBom(data, encoding) Then Return encoding
         Return Nothing
      End Function
      ''' <summary>
      ''' True only when the preamble is non-empty, the data is at least that long and begins with
      ''' it byte for byte. The length test keeps the loop from indexing past short data.
      ''' </summary>
      Private Shared Function DataStartsWithBom(data As Byte(),
                                                enc As System.Text.Encoding) As Boolean
         Dim bom As Byte() = enc.GetPreamble
         If bom.Length > 0 AndAlso data.Length >= bom.Length Then
            For p As Integer = 0 To bom.Length - 1
               If bom(p) <> data(p) Then Return False
            Next
            Return True
         End If
         Return False
      End Function
      Friend Shared Function GetIntOrString(b As String) As Object
         If b Is Nothing OrElse String.IsNullOrEmpty(b) Then Return String.Empty
         ' A case-insensitive "0x" prefix turns the rest into an Integer through VB's &h parsing,
         ' e.g. "0x1F" gives 31. Other text is returned unchanged as a String. Invalid digits
         ' after the prefix make CInt throw.
         If b.Length >= 2 AndAlso b.Substring(0, 2).ToLower = "0x" Then
            Return CInt("&h" & b.Substring(2))
         Else
            Return b
         End If
      End Function
      Friend Shared Function GetStringValue(str As Object) As String
         ' Nothing and empty text both give String.Empty; any other value comes back as its
         ' ToString text, e.g. 42 gives "42".
         If str Is Nothing OrElse String.IsNullOrEmpty(str) Then Return String.Empty
         If TypeOf str Is String Then
            Return CStr(str)
         Else
            Return str.ToString
         End If
      End Function
      ''' <summary>
      ''' Reads each element as a hex byte, so {"0A", "ff"} gives {10, 255}. A value above FF or
      ''' non-hex text makes CByte throw. An empty array gives an empty array.
      ''' </summary>
      Friend Shared Function HexToByte(v As String()) As Byte()
         If v.Length > 0 Then
            Dim b(0 To v.Length - 1) As Byte
            For p As Integer = 0 To v.Length - 1
               b(p) = CByte("&h" & v(p))
            Next
            Return b
         Else
            Return {}
         End If
      End Function
      Friend Shared Function HexToInteger(b As String) As Integer
         ' "0x1F" gives 31 and "42" gives 42. Nothing, empty text and non-numeric text such as
         ' "1F" without the prefix give 0.
         If b Is Nothing OrElse b.Length = 0 Then Return 0
         If b.Length >= 2 AndAlso b.Substring(0, 2).ToLower = "0x" Then
            Return CInt("&h" & b.Substring(2))
         ElseIf IsNumeric(b) Then
            Return CInt(b)
         Else
            Return 0
         End If
      End Function
      ''' <summary>
      ''' CByte accepts numbers from 0 to 255 and numeric strings and throws on anything else;
      ''' Nothing yields an empty array.
      ''' </summary>
      Friend Shared Function ObjToByte(ar As Object()) As Byte()
         If ar IsNot Nothing Then
            Dim b(0 To ar.Length - 1) As Byte
            For p As Integer = 0 To ar.Length - 1
               b(p) = CByte(ar(p))
            Next
            Return b
         Else
            Return {}
         End If
      End Function
      Friend Shared Function StringToBool(value As String) As Boolean
         ' Only Nothing, empty text and "0" count as False; every other value, including "false",
         ' returns True.
         If value Is Nothing OrElse value.Length = 0 OrElse value = "0" Then Return False
         Return True
      End Function
      ''' <summary>
      ''' GetBytes adds no preamble, so each character gives two bytes, e.g. "AB" gives four bytes;
      ''' Nothing encodes as an empty string and gives an empty array.
      ''' </summary>
      Friend Shared Function StringToByte(s As String) As Byte()
         If s Is Nothing Then
            Return System.Text.Encoding.Unicode.GetBytes("")
         Else
            Return System.Text.Encoding.Unicode.GetBytes(s)
         End If
      End Function
      Friend Shared Function StringToInteger(s As String) As Integer
         ' Text Convert.ToInt32 cannot turn into an Int32, such as "abc" or a value out of range,
         ' yields 0. GetNextFreeFileName relies on this for counters that are not numbers.
         Try
            Return System.Convert.ToInt32(s)
         Catch ex As Exception
            Return 0
         End Try
      End Function
   End Class
#End Region
#Region "CountedList"
   ''' <summary>
   ''' Counts names case-insensitively and keeps them in insertion order. Each distinct name keeps
   ''' the spelling of its first occurrence and a running count.
   ''' </summary>
   Friend Class CountedList
      ''' <summary>
      ''' LowerName is the key every comparison uses; Name keeps the first spelling seen.
      ''' </summary>
      Friend Class ListItem
         Friend Readonly Name As String
         Friend Readonly LowerName As String
         Private _Count As Integer
         Friend Property Count As Integer
            Get
               Return _Count
            End Get
            Set(value As Integer)
               _Count = value
            End Set
         End Property
         Friend Sub New(OriginalName As String, LowName As String)
            Try
               Name = OriginalName
               LowerName = LowName
               ' A new item stands for its first occurrence, so counting starts at 1, not 0.
               Count = 1
            Catch ex As Exception
               Log.WriteMsg(ex)
            End Try
         End Sub
      End Class
      ''' <summary>
      ''' Searched linearly by LowerName. It is created in the constructor, and every member assumes
      ''' it is not Nothing.
      ''' </summary>
      Private _List As List(Of ListItem)
      ''' <summary>
      ''' Returns the name's count after this call: adding "Ann", "ANN" and "ann" returns 1, 2 and
      ''' 3, while the stored Name stays "Ann".
      ''' </summary>
      Friend Function Add(Name As String) As Integer
         Dim ItemFound As Boolean = False
         Dim ActualItem As ListItem = Nothing
         ' CountOf lowercases the same way, which keeps both lookups consistent.
         Dim LowName As String = Name.ToLower
         ActualItem = Nothing
         For p As Integer = 0 To _List.Count - 1
            ActualItem = _List(p)
            If ActualItem.LowerName = LowName Then
               ' The flag is set when an existing item matches; ActualItem keeps pointing at that
               ' item for the increment below.
               ItemFound = True
               Exit For
            End If
         Next
         If Not ItemFound Then
            ' When the list is full, capacity grows by half the current count, e.g. 20 items at
            ' capacity 20 raise it to 30. A capacity of 0 skips this and leaves growth to
            ' List.Add.
            If _List.Capacity > 0 Then
               Dim added = _List.Count
               If added = _List.Capacity Then
                  ' The / result is a Double rounded back into the Integer, so odd counts round to
                  ' even, e.g. 21 gives 10.5 and then 10.
                  added = added / 2
                  _List.Capacity += added
               End If
            End If
            _List.Add(New ListItem(Name, LowName))
            Return 1
         Else
            With ActualItem
               .Count += 1
            End With
            Return ActualItem.Count
         End If
      End Function
      Friend Sub Clear()
         _List.Clear()
      End Sub
      Friend ReadOnly Property Count As Integer
         Get
            Return _List.Count
         End Get
      End Property
      ''' <summary>
      ''' Uses the same lowercase match as Add; an absent name or an empty list gives 0.
      ''' </summary>
      Friend Function CountOf(Name As String) As Integer
         If _List.Count > 0 Then
            Dim ActualItem As ListItem = Nothing
            Dim LowName As String = Name.ToLower
            For p As Integer = 0 To _List.Count - 1
               ActualItem = _List(p)
               If ActualItem.LowerName = LowName Then Return ActualItem.Count
            Next
         End If
         Return 0
      End Function
      ''' <summary>
      ''' Zero-based access in insertion order; an index at or beyond Count returns Nothing instead
      ''' of throwing.
      ''' </summary>
      Default Friend ReadOnly Property Item(index As Integer) As ListItem
         Get
            If _List.Count > index Then Return _List(index)
            Return Nothing
         End Get
      End Property
      Friend Sub New(Optional Capacity As Integer = 20)
         Try
            ' A negative capacity, which List would reject, is replaced by the default 20.
            If Capacity < 0 Then Capacity = 20
            _List = New List(Of ListItem)(Capacity)
         Catch ex As Exception
            Log.WriteMsg(ex)
         End Try
      End Sub
   End Class
#End Region
#Region "Crypt"
   Friend Class Crypt
#Region "Aes"
      ''' <summary>
      ''' Password-based AES-256 in CBC mode, from text to Base64 and back. Encrypt and Decrypt must
      ''' derive key and IV identically for a round trip to work.
      ''' </summary>
      Friend Class AES
         Friend Shared Function Encrypt(input As String,
                                        pwd As String) As String
            ' The password is also the salt, so it needs at least eight characters to pass the
            ' check in the full overload.
            Return Encrypt(input, pwd, pwd)
         End Function
         Friend Shared Function Encrypt(input As String,
                                        pwd As String,
                                        salt As String) As String
            ' A password that doubles as salt needs at least eight characters. Rfc2898DeriveBytes
            ' rejects any salt under eight bytes, so a short separate salt fails in its
            ' constructor instead.
            If pwd = salt AndAlso pwd.Length < 8 Then Throw New ArgumentException("pwd")
            Dim aesAlg As System.Security.Cryptography.AesManaged
            Dim cryptStream As System.Security.Cryptography.CryptoStream
            Dim target As Byte()
            ' Key material comes from the password and the UTF-8 bytes of the salt, with the
            ' class's default iteration count.
            Dim rfc2898 As System.Security.Cryptography.Rfc2898DeriveBytes =
               New System.Security.Cryptography.Rfc2898DeriveBytes(pwd, System.Text.Encoding.UTF8.GetBytes(salt))
            aesAlg = New System.Security.Cryptography.AesManaged()
            aesAlg.KeySize = 256
            aesAlg.BlockSize = 128
            aesAlg.Mode = Security.Cryptography.CipherMode.CBC
            ' The key takes the first 32 derived bytes and the IV the next 16. Decrypt requests
            ' the same sizes in the same order; any other order gives another key and IV and
            ' breaks decryption.
            aesAlg.Key = rfc2898.GetBytes(aesAlg.KeySize \ 8)
            aesAlg.IV = rfc2898.GetBytes(aesAlg.BlockSize \ 8)
            Dim cryptStrm As System.IO.MemoryStream = New System.IO.MemoryStream()
            cryptStream = New System.Security.Cryptography.CryptoStream(cryptStrm,
                                                                        aesAlg.CreateEncryptor(),
                                                                        System.Security.Cryptography.CryptoStreamMode.Write)
            target = System.Text.Encoding.UTF8.GetBytes(input)
            cryptStream.Write(target, 0, target.Length)
            ' FlushFinalBlock writes the last, padded block; without it the ciphertext is cut
            ' short and Decrypt fails.
            cryptStream.FlushFinalBlock()
            cryptStream.Close()
            'fertig
            Dim result As String = System.Convert.ToBase64String(cryptStrm.ToArray())
            cryptStrm.Close()
            aesAlg.Clear()
            Return result
         End Function
         Friend Shared Function Decrypt(input As String,
                                        pwd As String) As String
            ' Mirror of the two-argument Encrypt: the password is also the salt, so only text
            ' produced that way decrypts here.
            Return Decrypt(input, pwd, pwd)
         End Function
         Friend Shared Function Decrypt(input As String,
                                        pwd As String,
                                        salt As String) As String
            If pwd = salt AndAlso pwd.Length < 8 Then Throw New ArgumentException("pwd")
            Dim result As String = ""
            ' Must match Encrypt exactly: the same salt bytes, key and block sizes, and order of
            ' GetBytes calls.
            Dim rfc2898 As System.Security.Cryptography.Rfc2898DeriveBytes = New System.Security.Cryptography.Rfc2898DeriveBytes(pwd, System.Text.Encoding.UTF8.GetBytes(salt))
            Dim aesAlg As System.Security.Cryptography.AesManaged = New System.Security.Cryptography.AesManaged()
            aesAlg.KeySize = 256
            aesAlg.BlockSize = 128
            aesAlg.Mode = Security.Cryptography.CipherMode.CBC
            aesAlg.Key = rfc2898.GetBytes(aesAlg.KeySize \ 8)
            aesAlg.IV = rfc2898.GetBytes(aesAlg.BlockSize \ 8)
            Dim cryptStrm As System.IO.MemoryStream = New System.IO.MemoryStream()
            Dim cryptStream As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(cryptStrm,
                                                                                                                         aesAlg.CreateDecryptor(),
                                                                                                                         System.Security.Cryptography.CryptoStreamMode.Write)
            Try
               Dim target As Byte() = System.Convert.FromBase64String(input)
               cryptStream.Write(target, 0, target.Length)
               cryptStream.FlushFinalBlock()
               cryptStream.Close()
               ' fertig
               result = System.Text.Encoding.UTF8.GetString(cryptStrm.ToArray())
               cryptStrm.Close()
               aesAlg.Clear()
            Catch ex As Exception
               ' Malformed Base64, a wrong password or salt, and padding errors all surface as the
               ' same ArgumentException without the inner exception.
               Throw New ArgumentException("Invalid pwd")
            End Try
            Return result
         End Function
      End Class
#End Region
      Friend Class MD5Hash
         Friend Shared Function Compute(Input As String) As String
            Using hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create
               ' Hashes the UTF-16 little-endian bytes of the text, so the digest differs from one
               ' over its UTF-8 bytes.
               Dim hash As Byte() = System.Text.Encoding.Unicode.GetBytes(Input)
               hash = hasher.ComputeHash(hash)
               Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
               For i As Integer = 0 To hash.Length - 1
                  ' "x2" yields two lowercase hex digits per byte, a 32-character string for the
                  ' 16-byte digest.
                  sb.Append(hash(i).ToString("x2"))
               Next
               Return sb.ToString()
            End Using
         End Function
         Friend Shared Function Verify(Input As String, ExpectedHash As String) As Boolean
            ' checksum erstellen aus eingabeTextboxText und mit checksum vergleichen
            Dim comparer As StringComparer = StringComparer.OrdinalIgnoreCase
            ' Recomputes the hash and compares ignoring case, so an uppercase expected hash still
            ' matches.
            If (0 = comparer.Compare(Compute(Input), ExpectedHash)) Then
               Return True
            Else
               Return False
            End If
         End Function
      End Class
   End Class
#End Region
#Region "DataListUnique"
   Friend Class DataListUnique
      Implements ISerialize
      ''' <summary>
      ''' Each value is stored under itself as key. Collection keys compare case-insensitively, so
      ''' "A" and "a" count as one entry and the first spelling is kept.
      ''' </summary>
      Private _Coll As New Collection
      ''' <summary>
      ''' Set by every successful add, insert and remove and by Clear; only assigning Data resets
      ''' it, so it shows edits since the last load.
      ''' </summary>
      Private _Changed As Boolean = False
      Private _Delimiter As String = PrideTor.Semi
      Friend Property Changed As Boolean Implements ISerialize.Changed
         Get
            Return _Changed
         End Get
         Set(value As Boolean)
            _Changed = value
         End Set
      End Property
      Friend Property Delimiter As String Implements ISerialize.Delimiter
         Get
            Return _Delimiter
         End Get
         Set(value As String)
            _Delimiter = value
         End Set
      End Property
      ''' <summary>
      ''' A duplicate is rejected by the key lookup and returns False without touching Changed.
      ''' </summary>
      Friend Function Add(value As String) As Boolean
         If Not _Coll.Contains(value) Then
            _Coll.Add(value, key:=value)
            Changed = True
            Return True
         Else
            Return False
         End If
      End Function
      ''' <summary>
      ''' Inserting before position 1 needs an existing first element, so an empty collection takes
      ''' a plain Add instead.
      ''' </summary>
      Friend Function InsertFirst(value As String) As Boolean
         If _Coll.Count > 0 Then
            If Not _Coll.Contains(value) Then
               _Coll.Add(value, key:=value, before:=1)
               Changed = True
               Return True
            Else
               Return False
            End If
         Else
            _Coll.Add(value, key:=value)
            Changed = True
            Return True
         End If
      End Function
      ''' <summary>
      ''' Adds the other list's values in their order, skipping those already present; True if at
      ''' least one was new.
      ''' </summary>
      Friend Function Add(NewList As DataListUnique) As Boolean
         Dim result As Boolean = False
         Dim ValueOfNewList As String = ""
         With NewList._Coll
            For p As Integer = 1 To .Count
               ValueOfNewList = .Item(p)
               If Add(ValueOfNewList) Then result = True
            Next
         End With
         Return result
      End Function
      ''' <summary>
      ''' Marks the list as changed even when it was already empty.
      ''' </summary>
      Friend Sub Clear() Implements ISerialize.Clear
         If _Coll.Count > 0 Then
            _Coll = New Collection
         End If
         Changed = True
      End Sub
      Friend ReadOnly Property Count As Integer
         Get
            Return _Coll.Count
         End Get
      End Property
      ''' <summary>
      ''' Default property: list("x") answers whether that value is present; it does not return the
      ''' value.
      ''' </summary>
      Default Friend ReadOnly Property [Contains](name As String) As Boolean
         Get
            Return _Coll.Contains(name)
         End Get
      End Property
      ''' <summary>
      ''' Positions are one-based as in Collection; an index above Count returns Nothing, e.g.
      ''' Item(3) on a two-element list.
      ''' </summary>
      Friend ReadOnly Property Item(index As Integer) As String
         Get
            If _Coll.Count >= index Then
               Return _Coll(index)
            Else
               Return Nothing
            End If
         End Get
      End Property
      ''' <summary>
      ''' Returns the stored spelling of a case-insensitive match, or Nothing.
      ''' </summary>
      Friend ReadOnly Property Item(key As String) As String
         Get
            If _Coll.Contains(key) Then
               Return _Coll(key)
            Else
               Return Nothing
            End If
         End Get
      End Property
      ''' <summary>
      ''' One-based; an index above Count is ignored and leaves Changed as it was.
      ''' </summary>
      Friend Sub Remove(index As Integer)
         If _Coll.Count >= index Then
            _Coll.Remove(index)
            Changed = True
         End If
      End Sub
      Friend Sub Remove(key As String)
         If _Coll.Contains(key) Then
            _Coll.Remove(key)
            Changed = True
         End If
      End Sub
      ''' <summary>
      ''' Each value is followed by the delimiter, the last included, so "a" and "b" give "a;b;"; an
      ''' empty list gives "".
      ''' </summary>
      Friend Property Data As String
         Get
            Dim result As String = ""
            For p As Integer = 1 To _Coll.Count
               result = result & _Coll(p) & _Delimiter
            Next
            Return result
         End Get
         Set(value As String)
            ' Loading replaces the whole list. Pieces are trimmed, and empty ones and duplicates
            ' are dropped, so " a;;b;a " loads as "a" and "b".
            Clear()
            If value.Length > 0 Then
               Dim lines() As String = value.Split(_Delimiter)
               Dim line As String = ""
               For p As Integer = 0 To lines.Length - 1
                  line = lines(p).Trim
                  If line.Length > 0 Then Add(line)
               Next
            End If
            ' Reset last because Clear and Add above set it, so a freshly loaded list counts as
            ' unchanged.
            Changed = False
         End Set
      End Property
      ''' <summary>
      ''' Data without its trailing delimiter, so "a;b;" becomes "a;b".
      ''' </summary>
      Friend ReadOnly Property DataTrimmed As String
         Get
            Dim result As String = Data
            If result.EndsWith(_Delimiter) Then
               Return result.Substring(0, result.Length - _Delimiter.Length)
            Else
               Return result
            End If
         End Get
      End Property
      Friend Sub New(Optional Delim As String = PrideTor.Semi)
         Try
            _Delimiter = Delim
         Catch ex As Exception
            Log.WriteMsg(ex)
         End Try
      End Sub
   End Class
#End Region
#Region "DateTime"
   Friend Class DateTime
      Friend Shared Sub AddTimeStamp(ByRef Msg As String)
         ' Adds a bracketed local time in the current culture's default format and a CRLF. The
         ' caller's variable changes in place because Msg is ByRef.
         Msg = "[" & Now.ToString & "] " & Msg & vbCrLf
      End Sub
      Friend Shared Function GetDateDiff(interval As String,
                                         d1 As System.DateTime,
                                         d2 As System.DateTime) As Integer
         ' Only the "d" interval is handled; any other returns Nothing, which becomes 0 as an
         ' Integer.
         Select Case interval
            Case "d"
               ' Dropping the time parts counts calendar-day boundaries: 23:59 on one day to 00:01
               ' on the next gives 1, and an earlier d2 gives a negative count.
               d1 = New Date(d1.Year, d1.Month, d1.Day)
               d2 = New Date(d2.Year, d2.Month, d2.Day)
               Dim z As TimeSpan = d2 - d1
               Return z.TotalDays
            Case Else
               Return Nothing
         End Select
      End Function
      Friend Shared Function GetNow(addMs As Boolean) As String
         Dim clock As Microsoft.VisualBasic.Devices.Clock = New Microsoft.VisualBasic.Devices.Clock
         ' GmtTime is UTC, so the stamp does not depend on the local time zone, but the text
         ' carries no zone marker.
         Dim nowDate As Date = clock.GmtTime
         If addMs Then
            Return nowDate.ToString("yyyy-MM-ddTHH:mm:ss.fff")
         Else
            Return nowDate.ToString("yyyy-MM-ddTHH:mm:ss")
         End If
      End Function
   End Class
#End Region
#Region "Excel"
   Friend Class Excel
      ''' <summary>
      ''' Wraps a field in double quotes when it holds the delimiter, a CR or LF, a double quote or
      ''' an apostrophe, e.g. a;b with delimiter ; becomes "a;b". Empty text, or text without these
      ''' characters, is returned unchanged.
      ''' </summary>
      Friend Shared Function ValidateCsv(csv As String,
                                         delim As String) As String
         Dim q As String = """"
         Dim qq As String = q & q
         If csv.Length > 0 Then
            If (csv.IndexOf(delim) > -1 OrElse
                csv.IndexOf(vbCr) > -1 OrElse
                csv.IndexOf(vbLf) > -1 OrElse
                csv.IndexOf(q) > -1 OrElse
                csv.IndexOf("'") > -1) Then
               ' CRLF pairs shrink to LF before quoting, so a multi-line field keeps single line
               ' feeds inside the quotes.
               If csv.IndexOf(vbCrLf) > -1 Then csv = csv.Replace(vbCrLf, vbLf)
               ' Every double quote of the value is doubled, e.g. x" turns into "x""".
               csv = q & csv.Replace(q, qq) & q
            End If
         End If
         Return csv
      End Function
   End Class
#End Region
#Region "Exceptions"
   Friend Class Exceptions
      ''' <summary>
      ''' Signals that an asynchronous method is still running; its message follows the language in
      ''' PrideTor.Language.
      ''' </summary>
      Friend Class AsyncRunningException
         Inherits ApplicationException
         Friend Sub New(Optional inner As Exception = Nothing)
            MyBase.New(GetMsg(""), inner)
         End Sub
         Private Shared Function GetMsg(value As String) As String
            ' Language id 1031 selects the German message, every other id the English one.
            Select Case PrideTor.Language.LangId
               Case 1031
                  Return String.Format("Warte auf das Ende der asynchronen Methode.")
               Case Else
                  Return String.Format("Waiting for the finish of the asynchronous method.")
            End Select
         End Function
      End Class
   End Class
#End Region
#Region "File"
   ''' <summary>
   ''' Wraps a FileInfo with a Directory wrapper for its folder and adds copy, read and write
   ''' helpers and shared name utilities.
   ''' </summary>
   Friend Class File
      Private _Info As IO.FileInfo = Nothing
      Private _Directory As Directory = Nothing
      Friend Sub New(FullName As String)
         NewEx(New IO.FileInfo(FullName))
      End Sub
      Friend Sub New(Info As IO.FileInfo)
         NewEx(Info)
      End Sub
      ''' <summary>
      ''' Shared by both constructors; a Nothing FileInfo throws ArgumentNullException before any
      ''' field is set.
      ''' </summary>
      Private Sub NewEx(Info As IO.FileInfo)
         If Info Is Nothing Then Throw New ArgumentNullException
         _Info = Info
         _Directory = New Directory(_Info.Directory)
      End Sub
      Friend Function CopyTo(destFileName As String,
                             overwrite As Boolean) As File
         ' The destination is wrapped only to reach its folder and create it first, so the copy
         ' does not fail on a missing path.
         Dim newFileInfo As New File(destFileName)
         newFileInfo.Directory.Create()
         Dim fi As IO.FileInfo = Nothing
         ' Without overwrite, FileInfo.CopyTo throws an IOException when the target already
         ' exists.
         If overwrite Then
            fi = _Info.CopyTo(destFileName, overwrite:=True)
         Else
            fi = _Info.CopyTo(destFileName)
         End If
         ' Returns a wrapper for the copy; this object still refers to the source.
         Return New File(fi)
      End Function
      Friend Sub Delete()
         If Exists Then _Info.Delete()
      End Sub
      Friend ReadOnly Property Exists As Boolean
         Get
            ' FileInfo caches Exists once read, so changes made elsewhere afterwards may not show
            ' until the FileInfo is refreshed.
            Return _Info.Exists
         End Get
      End Property
      Friend Shared ReadOnly Property Exists(FullName As String) As Boolean
         Get
            Return IO.File.Exists(FullName)
         End Get
      End Property
      ''' <summary>
      ''' Opens an existing file with its associated program. Errors are logged, not thrown, and the
      ''' result is False on every path.
      ''' </summary>
      Friend Shared Function Start(FullName As String) As Boolean
         Try
            If Exists(FullName) Then System.Diagnostics.Process.Start(FullName)
         Catch ex As Exception
            Log.WriteMsg(ex)
         End Try
         Return False
      End Function
      ''' <summary>
      ''' Finds the highest counter among numbered copies in Path and returns the next name. Path is
      ''' joined to FileName by plain concatenation, so it needs a trailing separator.
      ''' </summary>
      Friend Shared Function GetNextFreeFileName(FileName As String,
                                                 Path As String,
                                                 FirstFileWithoutCounter As Boolean,
                                                 Optional CounterTemplate As String = " [*]") As String
         Dim leading As String = ""
         Dim counter As Integer
         Dim endStart As String = ""
         Dim existingName As String = ""
         Dim files() As IO.FileInfo = Nothing
         Dim p As Integer
         Dim searchedLeading As String = ""
         Dim searchedEnd As String = ""
         Dim counterText As String = ""
         Dim c As Integer
         Dim l As Integer
         Dim baseFile As PrideTor.File = Nothing
         Dim dir As PrideTor.Directory
         ' The asterisk marks where the counter goes; the text around it frames the number, " ["
         ' and "]" by default.
         c = CounterTemplate.IndexOf("*")
         If c < 0 Then Throw New ArgumentException
         searchedLeading = CounterTemplate.Substring(0, c)
         searchedEnd = CounterTemplate.Substring(c + 1)
         dir = New Directory(Path)
         dir.Create()
         baseFile = New File(Path & FileName)
         ' Name includes the extension, so for Report.txt the prefix is "Report.txt [" and the
         ' suffix "].txt", giving names such as Report.txt [1].txt.
         leading = baseFile.Name & searchedLeading
         endStart = searchedEnd & baseFile.Extension.ToLower
         files = dir.GetFiles(leading & "*")
         ' With no numbered files yet, the plain name is returned if requested and still free;
         ' otherwise counting starts at 1.
         If files.Length = 0 Then
            counter = 1
            If FirstFileWithoutCounter AndAlso Not baseFile.Exists Then Return Path & FileName
         Else
            ' The counter is the text between the last leading part and the suffix. For Report.txt
            ' [3].txt that starts at 12 and is 18 - 12 - 5 = 1 long, so "3", and the result uses
            ' 4.
            p = endStart.Length
            For i As Integer = 0 To files.Length - 1
               existingName = files(i).Name
               ' Only file names ending in the suffix count; text between the markers that is not
               ' a number counts as 0.
               If existingName.ToLower.EndsWith(endStart) Then
                  c = existingName.LastIndexOf(searchedLeading) + searchedLeading.Length
                  l = existingName.Length
                  counterText = existingName.Substring(c, l - c - p)
                  If Convert.StringToInteger(counterText) > counter Then counter = Convert.StringToInteger(counterText)
               End If
            Next
            ' The counter starts at 0, so matching files without a readable number still lead to
            ' 1.
            counter += 1
         End If
         Return Path & leading & counter & endStart
      End Function
      ''' <summary>
      ''' Replaces each of the eight listed characters with ReplaceBy, e.g. a:b?c becomes a_b_c; an
      ''' empty ReplaceBy removes them.
      ''' </summary>
      Friend Shared Function ReplaceInvalidChars(Filename As String,
                                                 Optional ReplaceBy As String = "_") As String
         Dim invalidChars() As String = New String(7) {"/", "\", ":", "?", """", "<", ">", "|"}
         For p As Integer = 0 To invalidChars.Length - 1
            Filename = Filename.Replace(invalidChars(p), ReplaceBy)
         Next
         Return Filename
      End Function
      Friend ReadOnly Property IsReadOnly As Boolean
         Get
            Return _Info.IsReadOnly
         End Get
      End Property
      Friend ReadOnly Property Directory As Directory
         Get
            Return _Directory
         End Get
      End Property
      Friend ReadOnly Property Name As String
         Get
            Return _Info.Name
         End Get
      End Property
      Friend ReadOnly Property NameOnly As String
         Get
            ' Cuts the name at the last occurrence of the extension, so archive.tar.gz gives
            ' archive.tar; a name without an extension stays whole.
            Dim index As Integer = If(_Info.Extension.Length = 0, _Info.Name.Length, _Info.Name.LastIndexOf(_Info.Extension))
            Return _Info.Name.Substring(0, index)
         End Get
      End Property
      Friend ReadOnly Property Extension As String
         Get
            Return _Info.Extension
         End Get
      End Property
      Friend Function Read(Optional ShareRead As Boolean = True) As String
         ' A missing file reads as an empty string rather than throwing.
         If Exists Then
            Dim fs As IO.FileStream = Nothing
            Dim sr As IO.StreamReader = Nothing
            Try
               If ShareRead Then
                  fs = _Info.Open(IO.FileMode.Open,
                                  IO.FileAccess.Read,
                                  IO.FileShare.Read)
               Else
                  fs = _Info.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
               End If
               ' StreamReader honours a byte order mark, so UTF-16 text from Write reads back
               ' correctly; an empty file skips the reader.
               If fs.Length > 0 Then
                  sr = New IO.StreamReader(fs)
                  Return sr.ReadToEnd
               Else
                  Return ""
               End If
            Finally
               ' Runs after the Return above, closing the reader before its stream.
               If sr IsNot Nothing Then sr.Close()
               If fs IsNot Nothing Then fs.Close()
            End Try
         Else
            Return ""
         End If
      End Function
      Friend Sub Write(Msg As String,
                       Append As Boolean)
         Dim fs As IO.FileStream = Nothing
         Dim sw As IO.StreamWriter = Nothing
         Try
            ' Created first so writing to a path in a new folder does not fail.
            _Directory.Create()
            If Append Then
               fs = New IO.FileStream(_Info.FullName,
                                      IO.FileMode.Append,
                                      IO.FileAccess.Write)
            Else
               fs = New IO.FileStream(_Info.FullName,
                                      IO.FileMode.OpenOrCreate,
                                      IO.FileAccess.ReadWrite)
               ' Truncates after OpenOrCreate; without it, shorter text would leave old bytes at
               ' the end.
               fs.SetLength(0)
            End If
            ' The writer emits the UTF-16 byte order mark only when writing starts at position 0,
            ' so appending to existing content adds none.
            sw = New IO.StreamWriter(fs, System.Text.Encoding.Unicode)
            sw.Write(Msg)
         Finally
            ' Closing the writer flushes its buffer into the stream before the stream closes.
            If sw IsNot Nothing Then sw.Close()
            If fs IsNot Nothing Then fs.Close()
         End Try
      End Sub
   End Class
#End Region
#Region "FileLocker"
   Partial Friend Class FileLocker
      ''' <summary>
      ''' Holds one file open exclusively for the object's lifetime, so other opens fail while it is
      ''' held; Read and Write share that single stream.
      ''' </summary>
      Private _Info As IO.FileInfo = Nothing
      ''' <summary>
      ''' The shared stream's position carries over from one call to the next.
      ''' </summary>
      Private _Fs As IO.FileStream = Nothing
      Private _Sr As IO.StreamReader = Nothing
      Private _Sw As IO.StreamWriter = Nothing
      Friend ReadOnly Property Info As IO.FileInfo
         Get
            Return _Info
         End Get
      End Property
      Friend Sub New(FullName As String)
         _Info = New IO.FileInfo(FullName)
         '=== Dateipfad existiert nicht?
         Dim di As IO.DirectoryInfo = _Info.Directory
         ' Creates a missing folder. FileShare.None makes the constructor throw an IOException if
         ' the file is already open elsewhere.
         If Not di.Exists Then di.Create()
         '=== Datei öffnen
         _Fs = New IO.FileStream(_Info.FullName,
                                IO.FileMode.OpenOrCreate,
                                IO.FileAccess.ReadWrite,
                                IO.FileShare.None)
      End Sub
      ''' <summary>
      ''' Reads from the current position, so it returns the whole file only while the position is
      ''' at the start, as right after construction.
      ''' </summary>
      Friend Function Read() As String
         Dim result As String = ""
         If _Fs.Length > 0 Then
            _Sr = New IO.StreamReader(_Fs)
            result = _Sr.ReadToEnd
         End If
         Return result
      End Function
      ''' <summary>
      ''' Without Append the file is truncated, which also moves the position back to 0. With
      ''' Append, writing continues at the current position.
      ''' </summary>
      Friend Sub Write(msg As String,
                       Optional Append As Boolean = False)
         '=== löschen und nach _Fs schreiben
         If Not Append Then _Fs.SetLength(0)
         ' Each call wraps the shared stream in a new UTF-16 writer, replacing the one kept from
         ' the previous call.
         _Sw = New IO.StreamWriter(_Fs, System.Text.Encoding.Unicode)
         _Sw.Write(msg)
         _Sw.Flush()
      End Sub
   End Class
#End Region
End Class
