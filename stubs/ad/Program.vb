' Stand-in for the domain's Active Directory: a plain sign-in and directory service for
' UserProfileCentral. It listens on 127.0.0.1 port 389 and speaks the small part of LDAP (BER over
' TCP) that System.DirectoryServices sends:
'  - Bind (simple): an anonymous bind (empty name and password) is accepted; so is a bind whose name
'    (user, DOMAIN\user or user@domain, in any case) and password match a line "user:password" of
'    accounts.txt. Any other bind is refused with invalidCredentials (49).
'  - Search: the filter (objectCategory=Computer), also inside an AND such as
'    (&(objectCategory=Computer)), returns one entry per line of computers.txt, with the attribute
'    Name under the name that was asked for. Any other search returns no entries and success.
'  - Unbind closes the connection. Requests that change the directory are refused with
'    unwillingToPerform (53); anything else it does not know is ignored.
' Each connection is served on its own thread.
'
' Usage: AdStandIn.exe [data folder] [port]
' accounts.txt and computers.txt are read from the data folder, by default the program's own folder
' (the build copies the examples there). They are read again for each request, so a change takes
' effect at once. Each request is written as one line to the console.
Module Program

    Private DataFolder As String

    Sub Main(args As String())
        DataFolder = If(args.Length > 0, args(0), AppDomain.CurrentDomain.BaseDirectory)
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), 389)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Log("listening on 127.0.0.1:" & port & ", data in " & Path.GetFullPath(DataFolder))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(AddressOf Serve)
            worker.IsBackground = True
            worker.Start(client)
        Loop
    End Sub

    Private Sub Log(text As String)
        Console.WriteLine(text)
        Console.Out.Flush()
    End Sub

    ' Serves one connection until the client unbinds, closes it or sends something that is not LDAP.
    Private Sub Serve(state As Object)
        Using client As TcpClient = CType(state, TcpClient)
            Try
                Dim stream As NetworkStream = client.GetStream()
                Do
                    Dim message As Ber = ReadElement(stream, &H30)
                    If message Is Nothing Then Exit Do
                    Dim parts As List(Of Ber) = message.Items()
                    If parts.Count < 2 Then Exit Do
                    Dim id As Long = parts(0).Number()
                    Dim op As Ber = parts(1)
                    Select Case op.Tag
                        Case &H60 ' BindRequest
                            Send(stream, id, Bind(op))
                        Case &H42 ' UnbindRequest
                            Log("unbind")
                            Exit Do
                        Case &H63 ' SearchRequest
                            Search(stream, id, op)
                        Case &H66, &H68, &H6C, &H6E, &H77 ' Modify, Add, ModifyDN, Compare, Extended
                            Log("request " & Hex(op.Tag) & " refused")
                            Send(stream, id, Result(op.Tag + 1, 53, "Not supported by this directory"))
                        Case &H4A ' DelRequest
                            Log("delete refused")
                            Send(stream, id, Result(&H6B, 53, "Not supported by this directory"))
                        Case Else ' Abandon and anything unknown: no answer
                            Log("request " & Hex(op.Tag) & " ignored")
                    End Select
                Loop
            Catch ex As Exception
                Log("connection dropped: " & ex.Message)
            End Try
        End Using
    End Sub

    Private Function Bind(op As Ber) As Byte()
        Dim items As List(Of Ber) = op.Items()
        Dim name As String = items(1).Text()
        If items(2).Tag <> &H80 Then
            Log("bind '" & name & "': not a simple bind")
            Return Result(&H61, 7, "Only simple binds are supported")
        End If
        Dim password As String = items(2).Text()
        Dim accepted As Boolean = (name = "" AndAlso password = "") OrElse IsAccount(name, password)
        Log("bind '" & name & "': " & If(accepted, "accepted", "refused"))
        If accepted Then Return Result(&H61, 0, "")
        Return Result(&H61, 49, "Invalid credentials")
    End Function

    ' True when the user part of name (user, DOMAIN\user or user@domain) and password match a line
    ' of accounts.txt.
    Private Function IsAccount(name As String, password As String) As Boolean
        Dim user As String = name
        If user.Contains("\") Then user = user.Substring(user.LastIndexOf("\"c) + 1)
        If user.Contains("@") Then user = user.Substring(0, user.IndexOf("@"c))
        If user = "" Then Return False
        For Each line As String In DataLines("accounts.txt")
            Dim colon As Integer = line.IndexOf(":"c)
            If colon > 0 AndAlso String.Equals(line.Substring(0, colon).Trim(), user, StringComparison.OrdinalIgnoreCase) _
                AndAlso line.Substring(colon + 1) = password Then Return True
        Next
        Return False
    End Function

    Private Sub Search(stream As Stream, id As Long, op As Ber)
        Dim items As List(Of Ber) = op.Items()
        Dim baseObject As String = items(0).Text()
        Dim sizeLimit As Long = items(3).Number()
        Dim filter As Ber = items(6)
        Dim wanted As New List(Of String)
        For Each attribute As Ber In items(7).Items()
            wanted.Add(attribute.Text())
        Next
        Dim count As Integer = 0
        If IsComputerFilter(filter) Then
            ' The attribute is returned under the name the client asked for (Name, name, ...).
            Dim names As New List(Of String)
            For Each attribute As String In wanted
                If String.Equals(attribute, "name", StringComparison.OrdinalIgnoreCase) Then names.Add(attribute)
            Next
            If wanted.Count = 0 OrElse wanted.Contains("*") Then names.Add("name")
            For Each pc As String In DataLines("computers.txt")
                If sizeLimit > 0 AndAlso count >= sizeLimit Then Exit For
                Dim attributes As New List(Of Byte())
                For Each attribute As String In names
                    attributes.Add(Tlv(&H30, OctetString(attribute), Tlv(&H31, OctetString(pc))))
                Next
                Dim dn As String = "CN=" & pc & If(baseObject = "", "", "," & baseObject)
                Send(stream, id, Tlv(&H64, OctetString(dn), Tlv(&H30, attributes.ToArray())))
                count += 1
            Next
        End If
        Log("search base '" & baseObject & "' filter " & FilterText(filter) & " attributes '" &
            String.Join(",", wanted) & "': " & count & " entries")
        Send(stream, id, Result(&H65, 0, ""))
    End Sub

    ' (objectCategory=Computer), alone or as every part of an AND.
    Private Function IsComputerFilter(filter As Ber) As Boolean
        Select Case filter.Tag
            Case &HA0
                Dim parts As List(Of Ber) = filter.Items()
                If parts.Count = 0 Then Return False
                For Each part As Ber In parts
                    If Not IsComputerFilter(part) Then Return False
                Next
                Return True
            Case &HA3
                Dim pair As List(Of Ber) = filter.Items()
                Return String.Equals(pair(0).Text(), "objectCategory", StringComparison.OrdinalIgnoreCase) AndAlso
                    String.Equals(pair(1).Text(), "computer", StringComparison.OrdinalIgnoreCase)
        End Select
        Return False
    End Function

    ' The filter in its text form, for the console log.
    Private Function FilterText(filter As Ber) As String
        Select Case filter.Tag
            Case &HA0, &HA1, &HA2
                Dim text As String = "(" & "&|!".Chars(filter.Tag - &HA0)
                For Each part As Ber In filter.Items()
                    text &= FilterText(part)
                Next
                Return text & ")"
            Case &HA3
                Dim pair As List(Of Ber) = filter.Items()
                Return "(" & pair(0).Text() & "=" & pair(1).Text() & ")"
            Case &H87
                Return "(" & filter.Text() & "=*)"
        End Select
        Return "(filter " & Hex(filter.Tag) & ")"
    End Function

    ' The non-empty lines of a file of the data folder, trimmed; none when the file is missing.
    Private Function DataLines(fileName As String) As List(Of String)
        Dim lines As New List(Of String)
        Dim file As String = Path.Combine(DataFolder, fileName)
        If Not IO.File.Exists(file) Then Return lines
        For Each line As String In IO.File.ReadAllLines(file)
            If line.Trim() <> "" Then lines.Add(line.Trim())
        Next
        Return lines
    End Function

    ' ---- BER ----

    ' One element: its tag and its contents.
    Private Class Ber
        Public Tag As Integer
        Public Value As Byte()

        Public Function Text() As String
            Return Encoding.UTF8.GetString(Value)
        End Function

        Public Function Number() As Long
            Dim n As Long = If(Value.Length > 0 AndAlso Value(0) >= &H80, -1L, 0L)
            For Each b As Byte In Value
                n = (n << 8) Or b
            Next
            Return n
        End Function

        ' The elements inside a constructed element.
        Public Function Items() As List(Of Ber)
            Dim list As New List(Of Ber)
            Using reader As New MemoryStream(Value)
                Do
                    Dim item As Ber = ReadElement(reader)
                    If item Is Nothing Then Exit Do
                    list.Add(item)
                Loop
            End Using
            Return list
        End Function
    End Class

    ' Reads one element; Nothing at the end of the stream. A cut-off element, or one whose tag is not
    ' the expected one (when given), throws.
    Private Function ReadElement(stream As Stream, Optional expected As Integer = -1) As Ber
        Dim tag As Integer = stream.ReadByte()
        If tag < 0 Then Return Nothing
        If expected >= 0 AndAlso tag <> expected Then Throw New InvalidDataException("Not an LDAP message")
        Dim length As Integer = ReadByteOrThrow(stream)
        If length >= &H80 Then
            Dim count As Integer = length And &H7F
            If count = 0 OrElse count > 3 Then Throw New InvalidDataException("Unsupported BER length")
            length = 0
            For i As Integer = 1 To count
                length = (length << 8) Or ReadByteOrThrow(stream)
            Next
        End If
        Dim value(length - 1) As Byte
        Dim done As Integer = 0
        While done < length
            Dim n As Integer = stream.Read(value, done, length - done)
            If n <= 0 Then Throw New EndOfStreamException()
            done += n
        End While
        Return New Ber With {.Tag = tag, .Value = value}
    End Function

    Private Function ReadByteOrThrow(stream As Stream) As Integer
        Dim b As Integer = stream.ReadByte()
        If b < 0 Then Throw New EndOfStreamException()
        Return b
    End Function

    Private Function Tlv(tag As Integer, ParamArray contents As Byte()()) As Byte()
        Dim body As New List(Of Byte)
        For Each part As Byte() In contents
            body.AddRange(part)
        Next
        Dim result As New List(Of Byte) From {CByte(tag)}
        If body.Count < &H80 Then
            result.Add(CByte(body.Count))
        Else
            Dim lengthBytes As New List(Of Byte)
            Dim n As Integer = body.Count
            While n > 0
                lengthBytes.Insert(0, CByte(n And &HFF))
                n >>= 8
            End While
            result.Add(CByte(&H80 Or lengthBytes.Count))
            result.AddRange(lengthBytes)
        End If
        result.AddRange(body)
        Return result.ToArray()
    End Function

    Private Function OctetString(text As String) As Byte()
        Return Tlv(&H4, Encoding.UTF8.GetBytes(text))
    End Function

    ' An INTEGER or ENUMERATED in its shortest two's complement form.
    Private Function Int(tag As Integer, value As Long) As Byte()
        Dim bytes As New List(Of Byte)
        Do
            bytes.Insert(0, CByte(value And &HFF))
            value >>= 8
        Loop Until (value = 0 AndAlso bytes(0) < &H80) OrElse (value = -1 AndAlso bytes(0) >= &H80)
        Return Tlv(tag, bytes.ToArray())
    End Function

    ' An LDAPResult with the given protocol tag: resultCode, matchedDN, diagnosticMessage.
    Private Function Result(tag As Integer, code As Integer, message As String) As Byte()
        Return Tlv(tag, Int(&HA, code), OctetString(""), OctetString(message))
    End Function

    Private Sub Send(stream As Stream, id As Long, op As Byte())
        Dim message As Byte() = Tlv(&H30, Int(&H2, id), op)
        stream.Write(message, 0, message.Length)
        stream.Flush()
    End Sub

End Module
