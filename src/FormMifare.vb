''' <summary>
''' Windows form that reads MIFARE wristband serial numbers through a PC/SC smart-card reader and
''' collects them in an in-memory list without duplicates. Loading the form opens a reader context
''' and fills the reader combo box. Each read reconnects to the chosen reader, sends a get-UID
''' command and turns the reply into a hex string. The command and reply buffers, card handle and
''' result code are form fields shared by every APDU helper, so each helper fills SendBuff and sets
''' the lengths before PerformTransmitAPDU and reads RecvBuff after it. Accepted serials go to a
''' DataTable, a text box and a count label, and closing the form releases the context.
''' </summary>
Public Class FormMifare
    Dim retCode As Integer
    Dim Protocol As Integer, Aprotocol As Integer
    Dim ReaderCount As Integer
    Dim hContext As IntPtr
    ''' <summary>
    ''' Card handle kept open after each read; GetCardSerial disconnects it before connecting again.
    ''' </summary>
    Dim hCard As IntPtr
    ''' <summary>
    ''' Shared APDU buffers with indices 0 to 262; every command builder writes into SendBuff and
    ''' reads the reply from RecvBuff, so only one exchange can be in flight at a time.
    ''' </summary>
    Dim SendBuff(0 To 262) As Byte, RecvBuff(0 To 262) As Byte
    Dim apdu As APDURec
    Dim array(256) As Byte
    Dim GlobalKey(7) As Byte
    Dim AppendCounter As Integer = 0
    Dim sendBuffLen As Integer, RecvBuffLen As Integer
    Dim arrData(15) As Byte
    ''' <summary>
    ''' Holds one string column, CardSerialNo, added in the Load handler; it must exist before any
    ''' read adds rows.
    ''' </summary>
    Dim dtMifareCard As New DataTable
    ''' <summary>
    ''' Base for generated numbers; GenAutoNumber increments it before use, so the first number
    ''' issued is 1001001.
    ''' </summary>
    Dim iRunningNumber As Integer = 1001000

#Region "buttons"

    Private Sub btnReadCard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReadCard.Click
        If cmbReader.Items.Count = 0 Then
            InitiateReaderDevice()
            ' The status label is empty only when InitiateReaderDevice found at least one reader,
            ' so a read is attempted only after a successful rescan.
            If lblSmartCardReaderConnection.Text = "" Then DoReadCard()
        Else
            ' Probes for a card first; DoReadCard then connects and reads the serial a second
            ' time.
            If GetCardSerial(cmbReader.Text) = "" Then
                txtCardNo.Text = ""
                Me.ShowProcessStatus("Wrist Band Not Detected.", True)
            Else
                Me.ShowProcessStatus("", False)
                DoReadCard()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Issues the next running number instead of the card's own serial, but only once a card is
    ''' present; unlike DoReadCard it does no duplicate check.
    ''' </summary>
    Private Function GenAutoNumber() As Boolean

        Try
            txtCardNo.Text = GetCardSerial(cmbReader.Text)
            If txtCardNo.Text = "" Then
                Me.ShowProcessStatus("Wrist Band Not Detected.", True)
                Return False
            End If

            iRunningNumber += 1
            Dim dRow As DataRow
            dRow = dtMifareCard.NewRow
            dRow.BeginEdit()
            dRow("CardSerialNo") = iRunningNumber.ToString
            dRow.EndEdit()
            dtMifareCard.Rows.Add(dRow)
            dtMifareCard.AcceptChanges()


            ' A line break goes before every entry except the first, so the box holds one value
            ' per line.
            If Me.RichTextBox1.TextLength = 0 Then
                Me.RichTextBox1.AppendText(iRunningNumber.ToString)
            Else
                Me.RichTextBox1.AppendText(vbCrLf)
                Me.RichTextBox1.AppendText(iRunningNumber.ToString)
            End If
            Me.RichTextBox1.SelectionStart = Me.RichTextBox1.Text.Length
            Me.RichTextBox1.ScrollToCaret()
            lblCardCount.Text = dtMifareCard.Rows.Count

            ' The text box shows the generated number, replacing the serial read above.
            txtCardNo.Text = iRunningNumber.ToString
            Me.ShowProcessStatus("", False)
        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show("Read Card Error:" & vbCrLf & ex.Message)
            Return False
        End Try

    End Function

    Private Function DoReadCard() As Boolean

        Try
            txtCardNo.Text = GetCardSerial(cmbReader.Text)
            If txtCardNo.Text = "" Then
                Me.ShowProcessStatus("Wrist Band Not Detected.", True)
                Return False
            End If

            ' The hex serial is matched as a quoted string in a DataTable filter; a repeat only
            ' raises a message and the function still returns True.
            If dtMifareCard.Select("CardSerialNo='" & txtCardNo.Text & "'").Length > 0 Then
                MessageBox.Show(txtCardNo.Text & " already exists.")
            Else
                Dim dRow As DataRow
                dRow = dtMifareCard.NewRow
                dRow.BeginEdit()
                dRow("CardSerialNo") = txtCardNo.Text
                dRow.EndEdit()

                dtMifareCard.Rows.Add(dRow)
                dtMifareCard.AcceptChanges()

                If Me.RichTextBox1.TextLength = 0 Then
                    Me.RichTextBox1.AppendText(txtCardNo.Text)
                Else
                    Me.RichTextBox1.AppendText(vbCrLf)
                    Me.RichTextBox1.AppendText(txtCardNo.Text)
                End If
                lblCardCount.Text = dtMifareCard.Rows.Count

                Me.ShowProcessStatus("", False)
            End If

            Return True
        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show("Read Card Error:" & vbCrLf & ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "function Area"

    ''' <summary>
    ''' Returns the card UID as uppercase hex, or an empty string if connecting fails; a failed
    ''' status word also shows a message box.
    ''' </summary>
    Private Function GetCardSerial(ByVal sReaderName As String) As String
        Dim sResult As String
        ' The card stays connected after a read; the previous connection is closed before a new one.
        If hCard <> IntPtr.Zero Then SCardDisconnect(hCard, SCARD_LEAVE_CARD)
        ' Shared mode with either T=0 or T=1; the protocol the reader picks lands in Aprotocol,
        ' which PerformTransmitAPDU uses later.
        retCode = SCardConnect(hContext, sReaderName, SCARD_SHARE_SHARED, _
            SCARD_PROTOCOL_T0 Or SCARD_PROTOCOL_T1, hCard, Aprotocol)
        If (retCode <> ModWinsCard.SCARD_S_SUCCESS) Then
            Return ""
        End If

        ClearBuffers()

        ' Setting Parameter
        SendBuff(0) = &HFF
        ' Together with the FF above, this forms the PC/SC Get Data command FF CA 00 00 00, which
        ' asks the reader for the card UID.
        SendBuff(1) = &HCA
        SendBuff(2) = &H0
        SendBuff(3) = &H0
        SendBuff(4) = &H0
        sendBuffLen = 5
        ' The expected reply length is the UID plus two status bytes: 4 + 2 = 6 for the first UID
        ' type, 7 + 2 = 9 otherwise.
        If cboUIDType.SelectedIndex = 0 Then
            RecvBuffLen = 6
        Else
            RecvBuffLen = 9
        End If

        PerformTransmitAPDU(apdu, sendBuffLen, RecvBuffLen, True)

        ' Success needs 90 00 in the last two expected positions; for example, a reply of 1A 2B 3C
        ' 4D 90 00 with length 6 takes bytes 0 to 3 and gives "1A2B3C4D".
        If (RecvBuff(RecvBuffLen - 2) = &H90 And RecvBuff(RecvBuffLen - 1) = &H0) Then
            Dim i As Integer
            For i = 0 To RecvBuffLen - 3
                sResult = sResult + String.Format("{0:X2}", RecvBuff(i))
            Next
            Return sResult
        Else
            MsgBox("Get Card Serial Number Fail")
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Zeroes indices 0 to 128 of both buffers; higher indices keep their earlier contents.
    ''' </summary>
    Private Sub ClearBuffers()
        Dim l As Long

        For l = 0 To 128
            RecvBuff(l) = 0
            SendBuff(l) = 0
        Next l
    End Sub

    ''' <summary>
    ''' Sends SendBuffLen bytes of SendBuff to the card and receives into RecvBuff under the
    ''' protocol negotiated at connect; the apdu and DataFlag arguments are not read. Lengths arrive
    ''' by value, so callers judge success by the status bytes at their expected offset, and retCode
    ''' keeps the call's result.
    ''' </summary>
    Private Sub PerformTransmitAPDU(ByRef apdu As APDURec, ByVal SendBuffLen As Byte, ByVal RecvBuffLen As Byte, ByVal DataFlag As Boolean)
        Dim pioSendRequest As SCARD_IO_REQUEST
        Dim pioRecvRequest As SCARD_IO_REQUEST

        pioSendRequest.dwProtocol = Aprotocol
        ' Len gives the structure size that the PC/SC request header expects.
        pioSendRequest.cbPciLength = Len(pioSendRequest)

        ' Return array
        pioRecvRequest.dwProtocol = Aprotocol
        pioRecvRequest.cbPciLength = Len(pioRecvRequest)

        retCode = SCardTransmit(hCard, pioSendRequest, SendBuff, SendBuffLen, pioRecvRequest, RecvBuff, RecvBuffLen)
    End Sub

    ''' <summary>
    ''' Loads a six-byte key into the reader and authenticates the card for one block; each key part
    ''' is a hex byte string such as "FF". Returns False on empty input, a sector-trailer block or
    ''' any status other than 90 00.
    ''' </summary>
    Private Function GetAuthenticate(ByVal sBlockId As String, ByVal sKey1 As String, ByVal sKey2 As String, ByVal sKey3 As String, ByVal sKey4 As String, ByVal sKey5 As String, ByVal sKey6 As String) As Boolean

        If (sBlockId = "") Then
            MsgBox("Please provide input for block no")
            Return False
        End If

        If (sKey1 = "") Or (sKey2 = "") Or (sKey3 = "") Or (sKey4 = "") Or (sKey5 = "") Or (sKey6 = "") Then
            MsgBox("One or more of the key is empty")
            Return False
        End If

        ' The block id is hex, as in Step 2. Every fourth block (3, 7, B ...) is a sector trailer
        ' and is refused.
        If (Val("&H" & sBlockId) + 1) Mod 4 = 0 Then
            MsgBox("This block is for Sector Trailer. Can not be edited")
            Return False
        End If

        ' Step 1: Load Authetication Keys
        SendBuff(0) = &HFF
        ' FF 82 is the load-keys command; Lc of 6 means six key bytes follow, so the send length
        ' is 6 + 5 = 11.
        SendBuff(1) = &H82
        SendBuff(2) = &H0
        SendBuff(3) = &H60
        SendBuff(4) = &H6 ' Lc

        SendBuff(5) = Val("&H" & sKey1)
        SendBuff(6) = Val("&H" & sKey2)
        SendBuff(7) = Val("&H" & sKey3)
        SendBuff(8) = Val("&H" & sKey4)
        SendBuff(9) = Val("&H" & sKey5)
        SendBuff(10) = Val("&H" & sKey6)

        sendBuffLen = SendBuff(4) + 5
        RecvBuffLen = 2
        PerformTransmitAPDU(apdu, sendBuffLen, RecvBuffLen, True)

        If Not (RecvBuff(RecvBuffLen - 2) = &H90 And RecvBuff(RecvBuffLen - 1) = &H0) Then
            Return False
        End If

        ' Step 2: Authenticate
        ClearBuffers()
        SendBuff(0) = &HFF
        ' FF 86 with five data bytes is the general authenticate command; the block number sits in
        ' the third data byte and is parsed from hex like the keys.
        SendBuff(1) = &H86
        SendBuff(2) = &H0
        SendBuff(3) = &H0
        SendBuff(4) = &H5

        SendBuff(5) = &H1
        SendBuff(6) = &H0
        SendBuff(7) = Val("&H" & sBlockId)
        SendBuff(8) = &H60
        SendBuff(9) = &H20

        sendBuffLen = 10
        RecvBuffLen = 2
        PerformTransmitAPDU(apdu, sendBuffLen, RecvBuffLen, True)

        If (RecvBuff(RecvBuffLen - 2) = &H90 And RecvBuff(RecvBuffLen - 1) = &H0) Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Procedure"

    ''' <summary>
    ''' Reader setup runs before the table column is added.
    ''' </summary>
    Private Sub FormMifare_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        InitiateReaderDevice()
        dtMifareCard.Columns.Add("CardSerialNo", GetType(String))

    End Sub

    Private Sub FormMifare_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Releasing the context also closes the card connection made under it.
        SCardReleaseContext(hContext)
    End Sub

    ''' <summary>
    ''' Releases any previous context, opens a new one and lists reader names into cmbReader; the
    ''' status label shows whether any reader was found.
    ''' </summary>
    Private Sub InitiateReaderDevice()

        Dim ReaderList As String
        Dim ReaderGroups As String
        Dim i As Integer
        ' A 256-character buffer of nulls receives the reader list and ReaderCount passes its
        ' length, so an empty result reads as an empty list.
        For i = 0 To 255
            ReaderList = ReaderList & Chr(0)
        Next i
        ReaderCount = 255

        If hContext <> IntPtr.Zero Then SCardReleaseContext(hContext)
        retCode = SCardEstablishContext(SCARD_SCOPE_USER, 0, 0, hContext)
        If (retCode <> SCARD_S_SUCCESS) Then
        End If

        retCode = SCardListReaders(hContext, ReaderGroups, ReaderList, ReaderCount)
        LoadListToControl(cmbReader, ReaderList)

        If cmbReader.Items.Count > 0 Then
            cmbReader.SelectedIndex = 0
            Me.ShowProcessStatus("", False)
        Else
            Me.ShowProcessStatus("Mifare Card Reader Not Detected", True)
        End If
        ' Resets the UID length choice to the first option, which gives the 6-byte reply length in
        ' GetCardSerial.
        cboUIDType.SelectedIndex = 0
    End Sub

#End Region

#Region "method"

    ''' <summary>
    ''' Parses a PC/SC multi-string, where names are separated by one null and the list ends at two.
    ''' For "A" null "B" null null, the outer loop adds "A", skips the separator, adds "B", then
    ''' stops at the second null.
    ''' </summary>
    Public Sub LoadListToControl(ByVal Ctrl As ComboBox, ByVal ReaderList As String)
        Dim Index As Integer = 1
        Dim Reader As String = ""
        Ctrl.Items.Clear()
        Do While Mid(ReaderList, Index, 1) <> vbNullChar
            Do While Mid(ReaderList, Index, 1) <> vbNullChar
                Reader = Reader & Mid(ReaderList, Index, 1)
                Index = Index + 1
            Loop
            Ctrl.Items.Add(Reader)
            Reader = ""
            Index = Index + 1
        Loop

    End Sub

    ''' <summary>
    ''' An empty message hides the label; btnReadCard reads its text to decide whether reader setup
    ''' succeeded.
    ''' </summary>
    Private Sub ShowProcessStatus(ByVal sStatusMessage As String, ByVal isError As Boolean)
        Me.lblSmartCardReaderConnection.Text = sStatusMessage
        If sStatusMessage = "" Then
            Me.lblSmartCardReaderConnection.Visible = False
        Else
            If isError Then
                Me.lblSmartCardReaderConnection.ForeColor = Color.Red
            Else
                Me.lblSmartCardReaderConnection.ForeColor = Color.Green
            End If
            Me.lblSmartCardReaderConnection.Visible = True
        End If
    End Sub

#End Region


End Class
