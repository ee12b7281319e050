''' <summary>
''' Drives FormMifare through its controls as a user does. The reader and the band on it are set by
''' writing the file that the winscard stand-in reads at every call.
''' </summary>
Public Class FormMifareTests
    Implements IDisposable

    Const Reader As String = "Stand-in Reader 0"
    ''' <summary>
    ''' A new temporary file for each test class instance. The constructor publishes its path, and
    ''' Dispose deletes it.
    ''' </summary>
    Private ReadOnly StandIn As String = Path.GetTempFileName()
    Private Form As FormMifare

    Public Sub New()
        ' This is set in the constructor, so the variable is in place before Start, or a test,
        ' creates any FormMifare.
        Environment.SetEnvironmentVariable("SCARD_STANDIN", StandIn)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        File.Delete(StandIn)
    End Sub

    Private Sub PutOnReader(ByVal sReader As String, ByVal sUID As String)
        ' Format: the reader name on the first line and the band UID on the second. An empty
        ' reader means none is attached, and an empty UID means no band is present.
        File.WriteAllText(StandIn, sReader & vbLf & sUID & vbLf)
    End Sub

    ''' <summary>
    ''' The file is written before the form is constructed, so the reader list that the form fills
    ''' on start comes from it.
    ''' </summary>
    Private Sub Start(ByVal sReader As String, ByVal sUID As String)
        PutOnReader(sReader, sUID)
        Form = New FormMifare()
        Form.Show()
    End Sub

    ''' <summary>Clicks Read Card, closes the modal box it opens and returns its text ("" for none).</summary>
    Private Function ClickReadCard() As String
        Dim sBoxText As String = ""
        ' PerformClick blocks while a modal box runs its loop, and this timer ticks on that loop
        ' to find and close the box. If no box opens, sBoxText stays "".
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms
                        If box.GetType().Name = "MessageBoxForm" Then
                            ' The text is read by reflection from a non-public field, so this
                            ' depends on the private type and field names of the running WinForms
                            ' implementation.
                            sBoxText = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                            box.Close()
                            Exit For
                        End If
                    Next
                End Sub
            closer.Start()
            Form.btnReadCard.PerformClick()
        End Using
        Return sBoxText
    End Function

    <Fact>
    Public Sub StartSelectsTheListedReader()
        Start(Reader, "04A1B2C3")

        Assert.Equal(New Object() {Reader}, Form.cmbReader.Items.Cast(Of Object).ToArray())
        Assert.Equal(Reader, Form.cmbReader.Text)
        Assert.False(Form.lblSmartCardReaderConnection.Visible)
    End Sub

    <Fact>
    Public Sub ReadCardListsEachBandInOrder()
        Start(Reader, "04A1B2C3")
        Assert.Equal("", ClickReadCard())
        ' The band changes between clicks without recreating the form.
        PutOnReader(Reader, "04D5E6F7")
        Assert.Equal("", ClickReadCard())

        ' Each new UID adds one line in read order, and txtCardNo keeps the last one.
        Assert.Equal({"04A1B2C3", "04D5E6F7"}, Form.RichTextBox1.Lines)
        Assert.Equal("2", Form.lblCardCount.Text)
        Assert.Equal("04D5E6F7", Form.txtCardNo.Text)
    End Sub

    <Fact>
    Public Sub ReaderAttachedAfterStartIsReadInOneClick()
        Start("", "")
        Assert.True(Form.lblSmartCardReaderConnection.Visible)
        Assert.Equal("Mifare Card Reader Not Detected", Form.lblSmartCardReaderConnection.Text)
        Assert.Equal(Color.Red, Form.lblSmartCardReaderConnection.ForeColor)

        ' The reader attaches only now, yet the test expects one click to both detect it and read
        ' the band.
        PutOnReader(Reader, "04A1B2C3")
        Assert.Equal("", ClickReadCard())

        Assert.Equal("04A1B2C3", Form.RichTextBox1.Text)
        Assert.Equal("1", Form.lblCardCount.Text)
        Assert.False(Form.lblSmartCardReaderConnection.Visible)
    End Sub

    <Fact>
    Public Sub ReadCardAddsNothingForARepeatedMissingOrUnreadableBand()
        Start(Reader, "04A1B2C3")
        ClickReadCard()

        ' A repeated UID is reported in a box and not counted again.
        Assert.Equal("04A1B2C3 already exists.", ClickReadCard())
        Assert.Equal("1", Form.lblCardCount.Text)

        PutOnReader(Reader, "")
        Assert.Equal("", ClickReadCard())
        Assert.Equal("Wrist Band Not Detected.", Form.lblSmartCardReaderConnection.Text)
        Assert.Equal(Color.Red, Form.lblSmartCardReaderConnection.ForeColor)
        Assert.Equal("", Form.txtCardNo.Text)

        ' This UID is longer than the earlier ones and is rejected without changing the list.
        PutOnReader(Reader, "04A1B2C3D4E5F6")
        Assert.Equal("Get Card Serial Number Fail", ClickReadCard())
        Assert.Equal("1", Form.lblCardCount.Text)
        Assert.Equal("04A1B2C3", Form.RichTextBox1.Text)
    End Sub

    <Fact>
    Public Sub LoadListToControlSplitsTheMultiString()
        Form = New FormMifare()
        Dim readers As New ComboBox()

        ' Entries are null-separated and end in a double null. The empty tail must not become an
        ' item.
        Form.LoadListToControl(readers, "A" & vbNullChar & "B" & vbNullChar & vbNullChar)

        Assert.Equal(New Object() {"A", "B"}, readers.Items.Cast(Of Object).ToArray())
    End Sub
End Class
