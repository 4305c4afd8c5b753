''' <summary>The rules the jobs rest on: picking mistakes, saving with nothing checked, the counts reported.</summary>
Public Class RuleTests

    ''' <summary>
    ''' The expected text ends in a space, and the messages are compared exactly, so that trailing
    ''' space must stay.
    ''' </summary>
    Private Const NoReferences As String = "Selected drawing does not contain any references. Please select a different drawing. "

    <Fact>
    Public Sub PickingADrawingThatCannotBeListed()
        ' Empty.dwg gets no reference lines, and Open.dwg gets one loaded XREF.
        Dim dir As String = Folder(New Dictionary(Of String, String()) From {{"Empty.dwg", {}}, {"Open.dwg", {"XREF|A|A.dwg|Loaded"}}})
        ' Plain text under a drawing name, so reading it as a drawing fails.
        File.WriteAllText(Path.Combine(dir, "Text.dwg"), "not a drawing")
        Dim labels As New List(Of String)
        ' Each pick records the dialog label and then cancels, so the label can be checked after
        ' the dialog is gone.
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(Path.Combine(dir, "Empty.dwg")), Sub(form)
                                                                                       labels.Add(Label(form))
                                                                                       Click(form, "btn_Cancel")
                                                                                   End Sub)
        ' Only this pick's message is expected here.
        Assert.Equal({NoReferences}, Messages)
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(Path.Combine(dir, "Text.dwg")), Sub(form)
                                                                                      labels.Add(Label(form))
                                                                                      Click(form, "btn_Cancel")
                                                                                  End Sub)
        ' An unreadable file gives two messages in order: the read failure first, then the same
        ' no-references message as an empty drawing.
        Assert.StartsWith("Cannot read file from disk: ", Messages(0))
        Assert.Equal(NoReferences, Messages(1))
        ' Neither failed pick becomes the selection, so the label still shows NONE both times.
        Assert.Equal({"Current Selected Drawing: NONE", "Current Selected Drawing: NONE"}, labels)

        ' A drawing open in the host is in use: the dialog says so and closes.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(Path.Combine(dir, "Open.dwg"), False)
        ' No callback is given because the dialog closes itself after its message.
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(Path.Combine(dir, "Open.dwg")))
        Assert.Equal({"Selected file is already open or is read only, cannot proceed further." & vbLf &
                      "Please close the file or change the read/write status and try again."}, Messages)
    End Sub

    <Fact>
    Public Sub SavingWithNothingCheckedChangesNothing()
        Dim host As String = Path.Combine(Sample(), "Host.dwg")
        ' The file text is captured before the run so it can be compared byte for byte afterwards.
        Dim before As String = File.ReadAllText(host)
        ' Both save buttons are clicked with nothing checked, and each gives the same prompt; the
        ' label shows Host.dwg is still selected.
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(host), Sub(form)
                                                              Click(form, "btnSave")
                                                              Click(form, "btn_SaveOpen")
                                                              Assert.Equal("Current Selected Drawing: Host.dwg", Label(form))
                                                              Click(form, "btn_Cancel")
                                                          End Sub)
        Assert.Equal({"Please check an XREF to load or unload... ", "Please check an XREF to load or unload... "}, Messages)
        Assert.Equal(before, File.ReadAllText(host))
    End Sub

    <Fact>
    Public Sub SavingReportsTheCountsAndUnloadsUnderlays()
        ' Host.dwg holds two unloaded references (an XREF and an image) and two loaded underlays
        ' (a PDF and a DGN); the named extra files are created beside it.
        Dim dir As String = Folder(New Dictionary(Of String, String()) From {
            {"Host.dwg", {"XREF|A|A.dwg|Unloaded", "IMAGE|a.png|Unloaded", "PDF|p.pdf|Loaded", "DGN|d.dgn|Loaded"}},
            {"A.dwg", {}}}, "a.png", "p.pdf", "d.dgn")
        Dim host As String = Path.Combine(dir, "Host.dwg")
        Gui.Type("MELMEVEX_XREFLoadStatus",
                 Choose(host), Sub(form) Tool(form, "XREFBar1", "XR1SelAll"),
                 Sub(form) Click(form, "btnSave"),
                 Choose(host), Sub(form)
                                   Dim loaded As CheckedListBox = Part(form, "XrefListLoaded")
                                   ' IndexOf looks items up by their shown text, so the names must
                                   ' match the reference lines exactly.
                                   loaded.SetItemChecked(loaded.Items.IndexOf("p.pdf"), True)
                                   loaded.SetItemChecked(loaded.Items.IndexOf("d.dgn"), True)
                                   Click(form, "btnSave")
                                   Click(form, "btn_Cancel")
                               End Sub)
        ' Select-all plus save loads A and a.png, which gives 2; checking the PDF and DGN unloads
        ' them, which also gives 2. Each message starts with a line feed and names the full host
        ' path.
        Assert.Equal({vbLf & "2 references loaded in " & host, vbLf & "2 references unloaded in " & host}, Messages)
        ' The first line is kept, and the four reference lines keep their order, each with its
        ' status flipped.
        Assert.Equal({"STAND-IN DRAWING", "XREF|A|A.dwg|Loaded", "IMAGE|a.png|Loaded", "PDF|p.pdf|Unloaded", "DGN|d.dgn|Unloaded"}, File.ReadAllLines(host))
    End Sub

End Class
