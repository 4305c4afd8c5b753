''' <summary>One test for each job of shared/JOBS.md, run as a user runs it at the stand-in host.</summary>
Public Class JobTests

    <Fact>
    Public Sub StartCommandShowsTheDialogWithNoDrawing()
        ' The step runs from the host's Idle handler only once the dialog is the top visible form,
        ' so its results are copied out into locals and checked after Gui.Type returns.
        Dim shown As String = Nothing
        Gui.Type("MELMEVEX_XREFLoadStatus", Sub(form)
                                                 ' Modal is true only because
                                                 ' Application.ShowModalDialog shows the form with
                                                 ' ShowDialog.
                                                 Assert.True(form.Modal)
                                                 shown = Label(form)
                                                 Click(form, "btn_Cancel")
                                             End Sub)
        Assert.Equal("Current Selected Drawing: NONE", shown)
        ' An empty list also proves that no message box came up and that the step closed the
        ' dialog itself, since Answer records "left open: " for a dialog it has to close.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub SelectDrawingFillsTheThreeLists()
        ' Sample's folder holds A.dwg, Zone.dwg, site.png, logo.png, plan.dwf and spec.pdf; every
        ' other file its lines name is missing.
        Dim host As String = Path.Combine(Sample(), "Host.dwg")
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(host), Sub(form)
                                                              Assert.Equal("Current Selected Drawing: Host.dwg", Label(form))
                                                              Assert.Equal({"Zone", "logo.png"}, Items(form, "XrefListUnloaded"))
                                                              ' Assert.Equal on arrays compares in order, so these
                                                              ' checks fix the order in which each list is filled
                                                              ' as well as what it holds.
                                                              Assert.Equal({"A", "site.png", "plan.dwf"}, Items(form, "XrefListLoaded"))
                                                              ' Zone and logo.png are unloaded and their files
                                                              ' exist, so they sit in the first list. Gone,
                                                              ' gone.png and survey.dgn are loaded but have no
                                                              ' file. spec.pdf exists but is unloaded, yet it
                                                              ' appears here rather than in the first list.
                                                              Assert.Equal({"inner.png (Nested Reference - File Not Found)", "Gone (File Not Found)",
                                                                            "Old (Unreferenced XREF)", "N (Nested Reference)", "gone.png (File Not Found)",
                                                                            "spec.pdf (Unloaded - Open DWG to Reload)", "survey.dgn (File Not Found)"},
                                                                           Items(form, "ErrorList"))
                                                              Click(form, "btn_Cancel")
                                                          End Sub)
        Assert.Empty(Messages)
        ' Relative and bare paths resolve against the folder of the drawing that holds them.
        Dim dir As String = Folder(New Dictionary(Of String, String()) From {
            {"Host.dwg", {"XREF|B|.\sub\B.dwg|Loaded"}},
            {"sub/B.dwg", {"XREF|C|C.dwg|Loaded", "IMAGE|.\inner.png|Loaded"}},
            {"sub/C.dwg", {"XREF|N|N.dwg|Loaded", "IMAGE|..\top.png|Loaded"}}}, "sub/inner.png", "top.png")
        ' C.dwg is read from the sub folder that holds B.dwg, and its "..\top.png" resolves to
        ' dir/sub/../top.png, the top.png created at the top. For that reason neither image is
        ' marked File Not Found.
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(Path.Combine(dir, "Host.dwg")), Sub(form)
                                                                                       ' Only B is held by Host.dwg itself; C, N and both
                                                                                       ' images come from files further down, so they are
                                                                                       ' in the error list as nested.
                                                                                       Assert.Equal({"B"}, Items(form, "XrefListLoaded"))
                                                                                       Assert.Equal({"inner.png (Nested Reference)", "top.png (Nested Reference)", "C (Nested Reference)", "N (Nested Reference)"}, Items(form, "ErrorList"))
                                                                                       Click(form, "btn_Cancel")
                                                                                   End Sub)
    End Sub

    <Fact>
    Public Sub TrackNestedReferencesNamesEachParentFile()
        ' A holds N and a found image; C, loaded too, holds nothing and comes after A.
        Dim dir As String = Folder(New Dictionary(Of String, String()) From {
            {"Host.dwg", {"XREF|A|A.dwg|Loaded", "XREF|C|C.dwg|Loaded"}},
            {"A.dwg", {"XREF|N|N.dwg|Loaded", "IMAGE|inner.png|Loaded"}},
            {"C.dwg", {}}}, "inner.png")
        ' Steps run in queue order, one for each time the dialog is on top: the first ticks the
        ' box, the second picks the drawing, and the third checks the result.
        Gui.Type("MELMEVEX_XREFLoadStatus",
                 Sub(form) CType(Part(form, "chbxTrack"), CheckBox).Checked = True,
                 Choose(Path.Combine(dir, "Host.dwg")),
                 Sub(form)
                     ' C holds nothing, so both entries name A; the parent is shown by its xref
                     ' name, without ".dwg".
                     Assert.Equal({"inner.png (Nested Reference) - [Parent File: A ]", "N (Nested Reference) - [Parent File: A ]"}, Items(form, "ErrorList"))
                     CType(Part(form, "chbxTrack"), CheckBox).Checked = False
                     CType(Part(form, "chbxTrack"), CheckBox).Checked = True
                     Click(form, "btn_Cancel")
                 End Sub)
        Assert.Equal({"Reselect Drawing File to Run Track Changes... "}, Messages)
        ' N's parent C is found from the subfolder of B, the drawing that holds C.
        dir = Folder(New Dictionary(Of String, String()) From {
            {"Host.dwg", {"XREF|B|.\sub\B.dwg|Loaded"}}, {"sub/B.dwg", {"XREF|C|C.dwg|Loaded"}}, {"sub/C.dwg", {"XREF|N|N.dwg|Loaded"}}})
        Gui.Type("MELMEVEX_XREFLoadStatus",
                 Sub(form) CType(Part(form, "chbxTrack"), CheckBox).Checked = True,
                 Choose(Path.Combine(dir, "Host.dwg")),
                 Sub(form)
                     ' Each parent is the drawing that holds the nested reference, found through
                     ' B's sub folder.
                     Assert.Equal({"C (Nested Reference) - [Parent File: B ]", "N (Nested Reference) - [Parent File: C ]"}, Items(form, "ErrorList"))
                     Click(form, "btn_Cancel")
                 End Sub)
    End Sub

    <Fact>
    Public Sub ListToolsSortCheckClearAndInvert()
        Dim host As String = Path.Combine(Sample(), "Host.dwg")
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(host), Sub(form)
                                                              ' "logo.png" sorting before "Zone" shows the sort
                                                              ' ignores case; an ordinal sort would put "Zone"
                                                              ' first, since 'Z' is 90 and 'l' is 108.
                                                              ListTools(form, "XREFBar1", "XrefListUnloaded", {"logo.png", "Zone"}, "XR1Srt", "XR1SelAll", "XR1SelNon", "XR1Inv")
                                                              ListTools(form, "XREFBar2", "XrefListLoaded", {"A", "plan.dwf", "site.png"}, "XR2Sort", "XR2SelAll", "XR2SelNon", "XR2Inv")
                                                              Click(form, "btn_Cancel")
                                                          End Sub)
    End Sub

    ' Sort Ascending, Check All, Clear All, then Invert All Toggles with the first item checked.
    Private Shared Sub ListTools(form As Form, bar As String, name As String, sorted As String(), ParamArray tools As String())
        ' The tool names arrive in this order: sort, check all, clear all, then invert.
        Dim list As CheckedListBox = Part(form, name)
        Tool(form, bar, tools(0))
        Assert.Equal(sorted, Items(form, name))
        Tool(form, bar, tools(1))
        Assert.Equal(sorted.Length, list.CheckedItems.Count)
        Tool(form, bar, tools(2))
        Assert.Empty(list.CheckedItems)
        ' With the first item checked, inverting leaves every item checked except that one, so the
        ' expected result is the sorted list minus its head.
        list.SetItemChecked(0, True)
        Tool(form, bar, tools(3))
        Assert.Equal(sorted.Skip(1), list.CheckedItems.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub SaveOnlyAppliesTheCheckedChangesToTheFile()
        Dim host As String = Path.Combine(Sample(), "Host.dwg")
        ' Checking everything flips all five listed references: the two unloaded ones become
        ' loaded and the three loaded ones become unloaded.
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(host), Sub(form)
                                                              Tool(form, "XREFBar1", "XR1SelAll")
                                                              Tool(form, "XREFBar2", "XR2SelAll")
                                                              Click(form, "btnSave")
                                                              ' After a save, the dialog drops the drawing and
                                                              ' empties its lists.
                                                              Assert.Equal("Current Selected Drawing: NONE", Label(form))
                                                              Assert.Empty(Items(form, "XrefListUnloaded"))
                                                              Assert.Empty(Items(form, "XrefListLoaded"))
                                                              Click(form, "btn_Cancel")
                                                          End Sub)
        Assert.Equal({vbLf & "3 references unloaded and " & vbLf & "2 references loaded in " & host}, Messages)
        ' SaveAs writes the xref lines first, then the file lines by dictionary in order of first
        ' appearance. The lines keep their original order, and only the five listed references
        ' change status.
        Assert.Equal({"STAND-IN DRAWING", "XREF|A|.\A.dwg|Unloaded", "XREF|Zone|Zone.dwg|Loaded", "XREF|Gone|Gone.dwg|Loaded", "XREF|lib\Old|Old.dwg|Loaded",
                      "IMAGE|.\site.png|Unloaded", "IMAGE|logo.png|Loaded", "IMAGE|gone.png|Loaded",
                      "DWF|plan.dwf|Unloaded", "PDF|spec.pdf|Unloaded", "DGN|survey.dgn|Loaded"}, File.ReadAllLines(host))
    End Sub

    <Fact>
    Public Sub SaveAndOpenSavesThenOpensTheDrawing()
        Dim host As String = Path.Combine(Sample(), "Host.dwg")
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(host), Sub(form)
                                                              ' Index 0 of the unsorted first list is Zone, so a
                                                              ' single reference changes, and the message uses the
                                                              ' singular form.
                                                              CType(Part(form, "XrefListUnloaded"), CheckedListBox).SetItemChecked(0, True)
                                                              Click(form, "btn_SaveOpen")
                                                          End Sub)
        Assert.Equal({vbLf & "1 reference loaded in " & host}, Messages)
        ' Opening the drawing adds a document that becomes MdiActiveDocument.
        Assert.Equal(host, ActiveDrawing())
        Assert.Contains("XREF|Zone|Zone.dwg|Loaded", File.ReadAllLines(host))
    End Sub

    <Fact>
    Public Sub OpenWithoutSavingOpensTheDrawingAsItIs()
        Dim host As String = Path.Combine(Sample(), "Host.dwg")
        Dim before As String = File.ReadAllText(host)
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(host), Sub(form)
                                                              ' The checked item must not reach the file, because
                                                              ' nothing is saved.
                                                              CType(Part(form, "XrefListUnloaded"), CheckedListBox).SetItemChecked(0, True)
                                                              Click(form, "btnOpenNoSave")
                                                          End Sub)
        Assert.Empty(Messages)
        Assert.Equal(host, ActiveDrawing())
        Assert.Equal(before, File.ReadAllText(host))
    End Sub

    <Fact>
    Public Sub OpenDrawingCommandOpensTheLastPickedDrawing()
        Dim host As String = Path.Combine(Sample(), "Host.dwg")
        Gui.Type("MELMEVEX_XREFLoadStatus", Choose(host), Sub(form) Click(form, "btn_Cancel"))
        ' This command takes no dialog step; it reuses the path picked during the first command,
        ' which outlives that command even though the host makes a new instance of the declaring
        ' class for each instance method it invokes.
        Gui.Type("MELMEVEX_XREFOpenDrawing")
        Assert.Equal(host, ActiveDrawing())
        File.Delete(host)
        ' Gui.Type returns what Editor.WriteMessage wrote, since it redirects Console.Out while
        ' the command runs.
        Assert.Equal("File " & host & " does not exist, error opening document... ", Gui.Type("MELMEVEX_XREFOpenDrawing"))
    End Sub

    <Fact>
    Public Sub CancelAndEscCloseTheDialog()
        Gui.Type("MELMEVEX_XREFLoadStatus", Sub(form) Click(form, "btn_Cancel"))
        ' Calling ProcessDialogKey with Escape acts as that key press would. The empty Messages
        ' list then shows that the dialog closed without Answer's fallback.
        Gui.Type("MELMEVEX_XREFLoadStatus", Sub(form) GetType(Form).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {Keys.Escape}))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub HelpShowsUsageVersionAndLogo()
        ' The help dialog is opened from the main dialog's step, so Answer skips the main form
        ' while it is Busy. The help dialog takes the second step, and the main form takes the
        ' third after help closes.
        Dim results As New List(Of DialogResult)
        For Each button As String In {"OK_Button", "Cancel_Button"}
            Gui.Type("MELMEVEX_XREFLoadStatus",
                     Sub(form) Click(form, "btn_Help"),
                     Sub(help)
                         Assert.Contains("Track Nested References", Part(help, "TextBox1").Text)
                         Assert.Equal("App Version: 1.0.0.0", Part(help, "lblVersion").Text)
                         Assert.NotNull(CType(Part(help, "PictureBox1"), PictureBox).Image)
                         Click(help, button)
                         ' DialogResult is read after the click, so it records which button closed
                         ' the dialog.
                         results.Add(help.DialogResult)
                     End Sub,
                     Sub(form) Click(form, "btn_Cancel"))
        Next
        Assert.Equal({"OK", "Cancel"}, results.Select(Function(result) result.ToString()))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub HelpLinksStartIExploreWithTheirAddresses()
        ' A stand-in IExplore of the test's own, first on PATH, writes down each address it is given.
        Dim dir As String = Folder(New Dictionary(Of String, String()))
        Dim received As String = Path.Combine(dir, "received.txt")
        ' The script appends its arguments as one line to received.txt, one line per launch.
        File.WriteAllText(Path.Combine(dir, "IExplore"), "#!/bin/sh" & vbLf & "echo ""$*"" >> '" & received & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "IExplore")).WaitForExit()
        Dim path0 As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting the folder first on PATH makes this IExplore the one the links start; the
        ' Finally block restores PATH even if a step fails.
        Environment.SetEnvironmentVariable("PATH", dir & IO.Path.PathSeparator & path0)
        Dim links As String() = {"linkMELMEVEX", "linkExchange", "linkFacebook", "linkLinkedIn", "linkYouTube"}
        Try
            Gui.Type("MELMEVEX_XREFLoadStatus",
                     Sub(form) Click(form, "btn_Help"),
                     Sub(help)
                         For Each name As String In links
                             Dim link As LinkLabel = Part(help, name)
                             ' OnLinkClicked is invoked through reflection with the link's first
                             ' Link, as a click on it would.
                             GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
                             Assert.True(link.LinkVisited)
                         Next
                         Click(help, "OK_Button")
                     End Sub,
                     Sub(form) Click(form, "btn_Cancel"))
        Finally
            Environment.SetEnvironmentVariable("PATH", path0)
        End Try
        ' Started processes run on their own, so the test polls every 100 ms for up to 20 seconds
        ' until five lines exist.
        Dim deadline As Date = Date.Now.AddSeconds(20)
        Do While (Not File.Exists(received) OrElse File.ReadAllLines(received).Length < links.Length) AndAlso Date.Now < deadline
            Threading.Thread.Sleep(100)
        Loop
        ' The lines are sorted ordinally before the check, because the processes may finish in any
        ' order.
        Assert.Equal({"http://apps.exchange.autodesk.com/CIV3D/list/search?facet=author/Sample+Engineering+Group", "http://www.linkedin.com/company/sample-engineering-group",
                      "http://www.sampleengineering.example", "http://www.youtube.com/user/sampleuser", "https://www.facebook.com/SampleEngineeringGroup"},
                     File.ReadAllLines(received).OrderBy(Function(s) s, StringComparer.Ordinal))
    End Sub

End Class
