' Lets the user pick a DWG, reads it into a side Database without opening it in the editor, and
' sorts its DWG xrefs and its image, DWF, PDF and DGN attachments into a loaded list, an unloaded
' list and an error list. A save button reads the file again, reloads ticked unloaded entries,
' unloads ticked loaded ones and saves over the same path. The Shared fields hostPath and docname
' carry the chosen file from the load handler to the helpers and to the MELMEVEX_XREFOpenDrawing
' command. The open buttons queue that command so the drawing opens after the form closes. The
' load handler must run first.
Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class OpenDialogFull

    ''' <summary>
    ''' Full path of the drawing picked in the file dialog. It is Shared so the Shared Open command,
    ''' which has no form instance, can read it after the form is gone. It stays Nothing until
    ''' btn_Load_Click accepts a file, and the save handlers and LoadUnloadXREFs read and write this
    ''' path without checking it again. It is set before the in-use test, so it keeps a rejected
    ''' path too.
    ''' </summary>
    Public Shared hostPath As String = Nothing
    ''' <summary>
    ''' File name part of hostPath, for example "plan.dwg" from "C:\P\a\plan.dwg". Graph loops
    ''' compare trimmed node names with it to skip the node for the host drawing.
    ''' GetNestedXREFParentFile uses this same host name at every recursion depth, not the name of
    ''' the database it is searching.
    ''' </summary>
    Public Shared docname As String = Nothing
    ''' <summary>
    ''' Total of the three lists after a load pass. It is reset to zero at the start of each load,
    ''' so a read that throws before the total is taken leaves it at zero, and the "no references"
    ''' message follows.
    ''' </summary>
    Public Shared XREFCount As Integer = 0

    Private Sub OpenDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Same text the load handler puts back when a drawing yields no entries, so the label
        ' reads NONE whenever no drawing's lists are showing.
        Me.lblDrawing.Text = "Current Selected Drawing: NONE"
    End Sub
    'Select File Load Button Routine
    Private Sub btn_Load_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Load.Click
        ' The active document is used only to find its folder as the dialog's starting directory;
        ' the chosen file is read separately and the active drawing is not changed.
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Each load starts from empty lists and a zero count, so entries from a previously chosen
        ' drawing never mix with the new one.
        XREFCount = 0
        'Clears all the lists
        XrefListLoaded.Items.Clear()
        XrefListUnloaded.Items.Clear()
        ErrorList.Items.Clear()

        ' Worked example: "C:\Proj\A\plan.dwg" has its last backslash at index 9, so dwgPath is 10
        ' and dwgLength is 8. Remove(10, 8) leaves "C:\Proj\A\", the folder with its trailing
        ' backslash. GetFullPath makes the name absolute first, so a backslash is present.
        Dim CurrentDrawingName As String = System.IO.Path.GetFullPath(doc.Name)
        Dim dwgPath As Integer = CurrentDrawingName.LastIndexOf("\") + 1
        Dim dwgLength As Integer = CurrentDrawingName.Length - dwgPath
        Dim RootDirectory As String = CurrentDrawingName.Remove(dwgPath, dwgLength)

        ' The stream is opened only to prove the chosen file can be opened; its bytes are never
        ' read, because ReadDwgFile reads by path. It is closed in the Finally block whatever
        ' happens.
        Dim inStream As Stream = Nothing
        Dim dwgFileDialog As New OpenFileDialog()

        'Sets up New Dialogue
        dwgFileDialog.InitialDirectory = RootDirectory
        ' Only DWG files are offered. RestoreDirectory puts the process's current directory back
        ' after the dialog closes, so later relative path work is not affected by where the user
        ' browsed.
        dwgFileDialog.Filter = "dwg files (*.dwg)|*.dwg"
        dwgFileDialog.FilterIndex = 2
        dwgFileDialog.RestoreDirectory = True

        'Process actual loading of drawing file and access of references loaded and unloaded in the drawing
        If dwgFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' hostPath and docname are set as soon as the user confirms, before the in-use check.
            ' A rejected file therefore still leaves its path in the Shared field after the form
            ' closes.
            hostPath = dwgFileDialog.FileName
            docname = System.IO.Path.GetFileName(hostPath)

            ' SafeFileName is the bare file name without folders; it is used only for the label.
            Dim thisFileName As String = dwgFileDialog.SafeFileName
            lblDrawing.Text = "Current Selected Drawing: " & thisFileName

            'Check if the selected drawing file is open and cannot be edited
            If FileInUse(hostPath) Then
                MsgBox("Selected file is already open or is read only, cannot proceed further." + vbLf + _
                "Please close the file or change the read/write status and try again.")
                Me.Close()
            Else
                Try
                    inStream = dwgFileDialog.OpenFile()
                    If Not (inStream Is Nothing) Then
                        ' Built with no default drawing so that ReadDwgFile fills it from disk; it
                        ' is not attached to an editor document, so nothing appears on screen.
                        Dim xrefDb As Database = New Database(False, False)
                        ' FileShare.Read lets other readers open the file while this database
                        ' holds it. The empty string is the password argument.
                        xrefDb.ReadDwgFile(hostPath, FileShare.Read, False, "")
                        ' This transaction is the top transaction for the dictionary and object
                        ' reads below. CheckXREFFile, GetNestedXREFParentFile and
                        ' GetOtherNestedFiles start their own transactions on the same database
                        ' while this one is still open, so those become nested transactions.
                        Using xrefTx As Transaction = xrefDb.TransactionManager.StartTransaction()

                            ' The graph lists the host and every attached drawing, nested ones
                            ' included, so nested DWG xrefs are found here and not by
                            ' GetOtherNestedFiles.
                            Dim xrg As XrefGraph = xrefDb.GetHostDwgXrefGraph(False)
                            xrg.InitializeLifetimeService()
                            ' A graph with no nodes skips straight to the attachment dictionaries
                            ' below.
                            If xrg.NumNodes > 0 Then
                                Dim q As Integer = 0
                                ' For each node, blockname is the text after the last backslash of
                                ' its name. A name with no backslash gives LastIndexOf = -1, so
                                ' Remove(0, 0) keeps it whole; for example "Sub\grid" becomes
                                ' "grid" and "grid" stays "grid".
                                For q = 0 To xrg.NumNodes - 1
                                    Dim xrgNode As XrefGraphNode = xrg.GetXrefNode(q)
                                    Dim lastslash As Integer = xrgNode.Name.LastIndexOf("\")
                                    Dim blockname As String = xrgNode.Name.Remove(0, lastslash + 1)

                                    'If XREF is located in root folder check load status and then process other nested references
                                    If (blockname <> docname) Then
                                        ' A node that is not nested is attached directly to the
                                        ' host, so it has a block record in xrefDb that
                                        ' CheckXREFFile can find by name.
                                        If (Not xrgNode.IsNested) Then
                                            'Check files exist
                                            Dim index As Integer = 0
                                            ' Returns 0 when a block record of that name exists
                                            ' and its file resolves on disk, 1 when the record
                                            ' exists but the file is missing, and 2 when no xref
                                            ' block record has that name.
                                            index = CheckXREFFile(xrefDb, blockname)
                                            'If file exists then process load or unload
                                            If index = 0 Then
                                                ' Only an explicit Unloaded status goes to the
                                                ' unloaded list; every other status lands in the
                                                ' loaded list once the file-exists check has passed.
                                                If (xrgNode.XrefStatus = XrefStatus.Unloaded) Then
                                                    XrefListUnloaded.Items.Add(blockname)
                                                Else
                                                    XrefListLoaded.Items.Add(blockname)
                                                End If
                                                'Else flag up and add reference to our error list. Cannot process load or unload for missing files
                                            ElseIf index = 1 Then
                                                ' CheckErrorList scans the error list for the exact
                                                ' text, so the same message is added once even when
                                                ' several nodes or passes produce it.
                                                If CheckErrorList(blockname + " (File Not Found)") = False Then
                                                    ErrorList.Items.Add(blockname + " (File Not Found)")
                                                End If
                                            ElseIf index = 2 Then
                                                If CheckErrorList(blockname + " (Unreferenced XREF)") = False Then
                                                    ErrorList.Items.Add(blockname + " (Unreferenced XREF)")
                                                End If
                                            End If
                                        Else
                                            'Process nested references
                                            If (Not hostPath.Contains(blockname)) Then
                                                ' Stays Nothing unless tracking is on and a parent
                                                ' is found. Concatenating Nothing adds no text, so
                                                ' the entry then reads just "name (Nested
                                                ' Reference)".
                                                Dim thisParent As String = Nothing
                                                If (chbxTrack.Checked) Then
                                                    ' The placeholder text is only a sentinel and is
                                                    ' never shown. If no parent is found, msgparent
                                                    ' keeps it, thisParent stays Nothing, and no parent
                                                    ' suffix is added.
                                                    Dim msgparent As String = " - [Parent File: Unable to Track ]"
                                                    ' Walks the top-level xrefs, reading each one's file
                                                    ' from disk, to find which one attaches this name.
                                                    ' This can be slow on large reference trees, which
                                                    ' is why it runs only when the track box is ticked.
                                                    Dim paName As String = GetNestedXREFParentFile(xrefDb, blockname)
                                                    ' In VB, comparing a string with Nothing using <>
                                                    ' treats Nothing as an empty string. Both a Nothing
                                                    ' result and an empty name therefore count as not
                                                    ' found.
                                                    If (paName <> Nothing) Then
                                                        msgparent = paName
                                                    End If
                                                    If (msgparent <> " - [Parent File: Unable to Track ]") Then
                                                        thisParent = " - [Parent File: " & msgparent & " ]"
                                                    End If
                                                End If
                                                'If nested file was not already processed in another XREF then process and add to error list
                                                If CheckErrorList(blockname + " (Nested Reference)" + thisParent) = False Then
                                                    ErrorList.Items.Add(blockname + " (Nested Reference)" + thisParent)
                                                End If
                                            End If
                                        End If
                                        'Go find and process all other nested references in the nested references until all files have been processed.
                                        GetOtherNestedFiles(xrefDb, q)
                                    End If
                                Next
                            End If

                            'Load and unload other file types in the current drawing
                            Dim myDictionary As DBDictionary = CType(xrefTx.GetObject(xrefDb.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary)
                            'If images exist continue process. Else continue process to other file types
                            Dim imageDictName As String = "ACAD_IMAGE_DICT"
                            ' Each entry in this dictionary is a RasterImageDef. A drawing without
                            ' images has no such key, so the Contains check prevents GetAt from
                            ' failing on the missing entry.
                            If myDictionary.Contains(imageDictName) Then
                                Dim imageDictId As ObjectId = myDictionary.GetAt(imageDictName)
                                Dim imageDictionary As DBDictionary = CType(xrefTx.GetObject(imageDictId, OpenMode.ForRead), DBDictionary)
                                'Loop through all image files
                                For Each entry As DBDictionaryEntry In imageDictionary
                                    Dim imageDef As RasterImageDef = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), RasterImageDef)
                                    ' The displayed name comes from ActiveFileName, the path the
                                    ' definition currently uses, while the existence test below
                                    ' uses SourceFileName resolved against the host.
                                    ' LoadUnloadXREFs also matches images by the ActiveFileName
                                    ' tail, so the ticked names match.
                                    Dim imageLastSlash As Integer = imageDef.ActiveFileName.LastIndexOf("\")
                                    Dim imageBlockName As String = imageDef.ActiveFileName.Remove(0, imageLastSlash + 1)
                                    ' Worked example with host "C:\P\a\plan.dwg": "logo.png"
                                    ' becomes "C:\P\a\logo.png", ".\img\logo.png" becomes
                                    ' "C:\P\a\.\img\logo.png", and "D:\lib\logo.png" is kept as
                                    ' is.
                                    Dim imagePath As String = ConvertPaths(hostPath, imageDef.SourceFileName)
                                    'Check if path is valid
                                    If File.Exists(imagePath) Then
                                        'Check load status
                                        If imageDef.IsLoaded Then
                                            XrefListLoaded.Items.Add(imageBlockName)
                                        Else
                                            XrefListUnloaded.Items.Add(imageBlockName)
                                        End If
                                    Else
                                        If CheckErrorList(imageBlockName + " (File Not Found)") = False Then
                                            ErrorList.Items.Add(imageBlockName + " (File Not Found)")
                                        End If
                                    End If
                                Next
                            End If

                            'If DWFs exist continue process. Else continue process to other file types
                            Dim DWFDictName As String = "ACAD_DWFDEFINITIONS"
                            ' DWF, PDF and DGN underlays are handled alike. A loaded one goes to
                            ' the loaded list, but an unloaded one goes to the error list rather
                            ' than the unloaded list, so it cannot be ticked for loading. This
                            ' matches LoadUnloadXREFs, which only unloads these three kinds.
                            If myDictionary.Contains(DWFDictName) Then
                                Dim DWFDictId As ObjectId = myDictionary.GetAt(DWFDictName)
                                Dim DWFDict As DBDictionary = CType(xrefTx.GetObject(DWFDictId, OpenMode.ForRead), DBDictionary)
                                'Loop through all DWF files
                                For Each entry As DBDictionaryEntry In DWFDict
                                    Dim DWFDef As DwfDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), DwfDefinition)
                                    ' Unlike images, the displayed name here is taken from
                                    ' SourceFileName. LoadUnloadXREFs compares the ActiveFileName
                                    ' tail, so a ticked underlay matches only when both paths end
                                    ' in the same file name.
                                    Dim DWFLastSlash As Integer = DWFDef.SourceFileName.LastIndexOf("\")
                                    Dim DWFBlockName As String = DWFDef.SourceFileName.Remove(0, DWFLastSlash + 1)
                                    Dim DWFPath As String = ConvertPaths(hostPath, DWFDef.SourceFileName)
                                    'Check if path is valid
                                    If File.Exists(DWFPath) Then
                                        'Check load status
                                        If DWFDef.Loaded Then
                                            XrefListLoaded.Items.Add(DWFBlockName)
                                        Else
                                            If CheckErrorList(DWFBlockName + " (Unloaded - Open DWG to Reload)") = False Then
                                                ErrorList.Items.Add(DWFBlockName + " (Unloaded - Open DWG to Reload)")
                                            End If
                                        End If
                                    Else
                                        If CheckErrorList(DWFBlockName + " (File Not Found)") = False Then
                                            ErrorList.Items.Add(DWFBlockName + " (File Not Found)")
                                        End If
                                    End If
                                Next
                            End If

                            'If PDFs exist continue process. Else continue process to other file types
                            Dim PDFDictName As String = "ACAD_PDFDEFINITIONS"
                            ' Same handling as the DWF block above, for PDF underlays: an existing
                            ' loaded file is listed as loaded, an existing unloaded one is
                            ' reported as needing the drawing opened, and a missing one is
                            ' reported as not found.
                            If myDictionary.Contains(PDFDictName) Then
                                Dim PDFDictId As ObjectId = myDictionary.GetAt(PDFDictName)
                                Dim PDFDict As DBDictionary = CType(xrefTx.GetObject(PDFDictId, OpenMode.ForRead), DBDictionary)
                                'Loop through all PDF files
                                For Each entry As DBDictionaryEntry In PDFDict
                                    Dim PDFDef As PdfDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), PdfDefinition)
                                    Dim PDFLastSlash As Integer = PDFDef.SourceFileName.LastIndexOf("\")
                                    Dim PDFBlockName As String = PDFDef.SourceFileName.Remove(0, PDFLastSlash + 1)
                                    Dim PDFPath As String = ConvertPaths(hostPath, PDFDef.SourceFileName)
                                    'Check if path is valid
                                    If File.Exists(PDFPath) Then
                                        'Check load status
                                        If PDFDef.Loaded Then
                                            XrefListLoaded.Items.Add(PDFBlockName)
                                        Else
                                            If CheckErrorList(PDFBlockName + " (Unloaded - Open DWG to Reload)") = False Then
                                                ErrorList.Items.Add(PDFBlockName + " (Unloaded - Open DWG to Reload)")
                                            End If
                                        End If
                                    Else
                                        If CheckErrorList(PDFBlockName + " (File Not Found)") = False Then
                                            ErrorList.Items.Add(PDFBlockName + " (File Not Found)")
                                        End If
                                    End If
                                Next
                            End If

                            'If DGNs exist continue process. Else continue process to other file types
                            Dim DGNDictName As String = "ACAD_DGNDEFINITIONS"
                            ' Same handling as the DWF and PDF blocks, for DGN underlays; each
                            ' message text is checked against the error list before it is added,
                            ' so repeated names appear once.
                            If myDictionary.Contains(DGNDictName) Then
                                Dim DGNDictId As ObjectId = myDictionary.GetAt(DGNDictName)
                                Dim DGNDict As DBDictionary = CType(xrefTx.GetObject(DGNDictId, OpenMode.ForRead), DBDictionary)
                                'Loop through all DGN files
                                For Each entry As DBDictionaryEntry In DGNDict
                                    Dim DGNDef As DgnDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), DgnDefinition)
                                    Dim DGNLastSlash As Integer = DGNDef.SourceFileName.LastIndexOf("\")
                                    Dim DGNBlockName As String = DGNDef.SourceFileName.Remove(0, DGNLastSlash + 1)
                                    Dim DGNPath As String = ConvertPaths(hostPath, DGNDef.SourceFileName)
                                    'Check if path is valid
                                    If File.Exists(DGNPath) Then
                                        'Check load status
                                        If DGNDef.Loaded Then
                                            XrefListLoaded.Items.Add(DGNBlockName)
                                        Else
                                            If CheckErrorList(DGNBlockName + " (Unloaded - Open DWG to Reload)") = False Then
                                                ErrorList.Items.Add(DGNBlockName + " (Unloaded - Open DWG to Reload)")
                                            End If
                                        End If
                                    Else
                                        If CheckErrorList(DGNBlockName + " (File Not Found)") = False Then
                                            ErrorList.Items.Add(DGNBlockName + " (File Not Found)")
                                        End If
                                    End If
                                Next
                            End If

                            ' Error entries count too, so a drawing whose only references are
                            ' missing, nested or unreferenced still counts as having references
                            ' and does not trigger the "no references" message.
                            XREFCount = XrefListLoaded.Items.Count + XrefListUnloaded.Items.Count + ErrorList.Items.Count

                            ' Nothing was opened for write, so committing only ends the
                            ' transaction; the database is then disposed, which releases the file.
                            xrefTx.Commit()
                        End Using

                        xrefDb.Dispose()
                    End If
                Catch Ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Only AutoCAD runtime exceptions are caught here; other exception types leave
                    ' the handler after the Finally block. After a caught error XREFCount is still
                    ' zero, so the "no references" message follows this one.
                    MessageBox.Show("Cannot read file from disk: " + Ex.Message + vbNewLine + Ex.StackTrace.ToString())
                Finally
                    ' The FileStream.Close() method closes the stream and releases 
                    ' all resources associated with it, avoiding the need to explicitly
                    ' call the Dispose() method.
                    If Not (inStream Is Nothing) Then
                        ' Runs on success and on failure, so the file handle opened only for the
                        ' check is released either way.
                        inStream.Close()
                    End If
                End Try

                ' A zero total restores the NONE label but keeps hostPath, so the save and open
                ' buttons still see the last chosen path.
                If XREFCount <= 0 Then
                    'End dialog if no XREFs are found
                    MsgBox("Selected drawing does not contain any references. Please select a different drawing. ")
                    Me.lblDrawing.Text = "Current Selected Drawing: NONE"
                End If

            End If
        End If
    End Sub
    'Save and Open button click
    Private Sub btn_SaveOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SaveOpen.Click
        ' At least one tick in either list is required, because LoadUnloadXREFs acts only on
        ' ticked names and reports counts taken from the ticks.
        If (XrefListUnloaded.CheckedItems.Count > 0 Or XrefListLoaded.CheckedItems.Count > 0) Then
            ' The file is read again from disk with ReadWrite sharing instead of reusing the load
            ' pass's database, which has already been disposed. Using disposes it after
            ' LoadUnloadXREFs has saved it.
            Using xrefDb As Database = New Database(False, False)
                xrefDb.ReadDwgFile(hostPath, FileShare.ReadWrite, False, "")
                LoadUnloadXREFs(xrefDb, True)
            End Using
            Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            ' The command is queued, not called, so it runs once this handler returns and the
            ' editor is idle. The trailing space acts as Enter, and the command reads the Shared
            ' hostPath after the form has closed.
            doc.SendStringToExecute("MELMEVEX_XREFOpenDrawing ", True, False, False)
            Me.Close()
        Else
            MsgBox("Please check an XREF to load or unload... ")
        End If
    End Sub
    'Save button click
    Private Sub btn_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Same write as Save and Open, but the form stays up. The two reference lists and the
        ' label are cleared; the error list, hostPath and XREFCount keep their values, so a later
        ' button press without a new load finds no ticks and shows the prompt.
        If (XrefListUnloaded.CheckedItems.Count > 0 Or XrefListLoaded.CheckedItems.Count > 0) Then
            Using xrefDb As Database = New Database(False, False)
                xrefDb.ReadDwgFile(hostPath, FileShare.ReadWrite, False, "")
                LoadUnloadXREFs(xrefDb, True)
            End Using
            Me.lblDrawing.Text = "Current Selected Drawing: NONE"
            XrefListLoaded.Items.Clear()
            XrefListUnloaded.Items.Clear()
        Else
            MsgBox("Please check an XREF to load or unload... ")
        End If
    End Sub
    'Open without saving button
    Private Sub btnOpenNoSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenNoSave.Click
        ' Opens the chosen drawing as it is on disk; any ticks are ignored and nothing is written.
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        doc.SendStringToExecute("MELMEVEX_XREFOpenDrawing ", True, False, False)
        Me.Close()
    End Sub
    'Unloaded Reference List Invert button
    Private Sub XR1Inv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR1Inv.Click
        Dim itm As Integer
        ' Flips each item's tick state; with an empty list the loop body never runs because the
        ' upper bound is -1.
        For itm = 0 To XrefListUnloaded.Items.Count - 1
            XrefListUnloaded.SetItemChecked(itm, Not XrefListUnloaded.GetItemChecked(itm))
        Next itm
    End Sub
    'Unloaded Reference List Sort button
    Private Sub XR1Srt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR1Srt.Click
        ' Setting Sorted to True sorts the current items, and setting it back to False keeps that
        ' order while later additions go back to being appended at the end.
        XrefListUnloaded.Sorted = True
        XrefListUnloaded.Sorted = False
    End Sub
    'Unloaded Reference List Select All button
    Private Sub XR1SelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR1SelAll.Click
        ' The Short counter limits the loop to 32767 items; a longer list overflows the counter.
        ' An empty list gives an upper bound of -1, so nothing happens.
        Dim itm As Short
        For itm = 0 To XrefListUnloaded.Items.Count - 1
            XrefListUnloaded.SetItemChecked(itm, True)
        Next
    End Sub
    'Unloaded Reference List Select None button
    Private Sub XR1SelNon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR1SelNon.Click
        Dim itm As Short
        For itm = 0 To (XrefListUnloaded.Items.Count - 1)
            XrefListUnloaded.SetItemChecked(itm, False)
        Next
    End Sub
    'Loaded Reference List Sort button Button
    Private Sub XR2Sort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR2Sort.Click
        ' Same sort-then-reset step as for the unloaded list, so the sort applies once to the
        ' current items.
        XrefListLoaded.Sorted = True
        XrefListLoaded.Sorted = False
    End Sub
    'Loaded Reference List Sort button Routine Select All Button
    Private Sub XR2SelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR2SelAll.Click
        Dim itm As Short
        For itm = 0 To (XrefListLoaded.Items.Count - 1)
            XrefListLoaded.SetItemChecked(itm, True)
        Next itm
    End Sub
    'Loaded Reference List Sort button Routine Select None Button
    Private Sub XR2SelNon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR2SelNon.Click
        Dim itm As Short
        For itm = 0 To (XrefListLoaded.Items.Count - 1)
            XrefListLoaded.SetItemChecked(itm, False)
        Next itm
    End Sub
    'Loaded Reference List Sort button Routine Invert Button
    Private Sub XR2Inv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XR2Inv.Click
        Dim CountX2 As Integer
        For CountX2 = 0 To XrefListLoaded.Items.Count - 1
            XrefListLoaded.SetItemChecked(CountX2, Not XrefListLoaded.GetItemChecked(CountX2))
        Next
    End Sub

    'Cancel Button Routine
    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        ' Setting DialogResult marks the form as cancelled for whoever showed it; nothing is read
        ' or written and the Shared fields keep their values.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    'Display Instructions in Help File
    Private Sub btn_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Help.Click
        ' Shown through AutoCAD's modal dialog call so the editor stays blocked while help is
        ' open; Using disposes the help form when it closes.
        Using HelpForm As New HelpDialogExt
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(HelpForm)
        End Using
    End Sub

    'Track checkbox notification to refresh information in dialog
    Private Sub chbxTrack_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chbxTrack.CheckedChanged
        ' Tracking is applied only while the lists are built, so turning it on after a drawing is
        ' listed changes nothing until the drawing is chosen again. Turning it off gives no
        ' prompt.
        If (chbxTrack.Checked) Then
            If (XrefListLoaded.Items.Count > 0 Or XrefListUnloaded.Items.Count > 0 Or ErrorList.Items.Count > 0) Then
                MsgBox("Reselect Drawing File to Run Track Changes... ")
            End If
        End If
    End Sub

    'Check that the file is not loaded
    Private Shared Function FileInUse(ByVal sFile As String) As Boolean

        ' Requests read access with FileShare.None, which fails if any other handle has the file
        ' open. Every exception, whether a sharing violation, a missing file or denied access,
        ' returns True. A successful open is closed at once and returns False.
        Try
            Dim f As FileStream = File.Open(sFile, FileMode.Open, FileAccess.Read, FileShare.None)
            f.Close()
            f.Dispose()
            f = Nothing
        Catch
            Return True
        End Try

        Return False

    End Function
    'Process the load/unload of XREF files in the current drawing
    Private Sub LoadUnloadXREFs(ByVal xrefDb As Database, ByVal save As Boolean)

        ' Reopens the graph's work at the database level: it matches ticked names against xref
        ' block records and the four attachment dictionaries, applies the changes in one
        ' transaction, optionally saves over hostPath, and then reports counts taken from the
        ' ticks.
        Dim myLoadMsg As String = Nothing
        Dim myUnloadMsg As String = Nothing

        Using xrefTx As Transaction = xrefDb.TransactionManager.StartTransaction()

            ' Both collections hold block record ids. Ticks in the unloaded list collect ids to
            ' reload, and ticks in the loaded list collect ids to unload.
            Dim unloadXrefs, loadXrefs As ObjectIdCollection
            unloadXrefs = New ObjectIdCollection
            loadXrefs = New ObjectIdCollection
            ' Loop through our XREFs and add them to the appropriate 
            ' collection. Only resolved XREFs can be unloaded.
            Dim btId As ObjectId = xrefDb.BlockTableId
            ' ObjectId.GetObject opens through the database's top transaction, which is xrefTx, so
            ' these objects are closed when it commits. Opening for write is not needed to build
            ' the lists, but it is harmless here.
            Dim bt As BlockTable = btId.GetObject(OpenMode.ForWrite)
            For Each btrId As ObjectId In bt
                Dim btr As BlockTableRecord = btrId.GetObject(OpenMode.ForWrite)
                ' Only xref block records are matched. An image or underlay name that happens to
                ' equal a block name would also match here.
                If btr.IsFromExternalReference Then
                    If (XrefListUnloaded.CheckedItems.Count > 0) Then
                        For Each itm As String In XrefListUnloaded.CheckedItems
                            ' Names must be equal exactly; the listed names were trimmed graph
                            ' node names, which is how top-level xref blocks are named.
                            If itm = btr.Name Then
                                loadXrefs.Add(btrId)
                            End If
                        Next
                    End If
                    If (XrefListLoaded.CheckedItems.Count > 0) Then
                        For Each itm As String In XrefListLoaded.CheckedItems
                            If itm = btr.Name Then
                                unloadXrefs.Add(btrId)
                            End If
                        Next
                    End If
                End If
            Next

            ' Now we reload or unload as appropriate
            If (XrefListUnloaded.CheckedItems.Count > 0) Then
                ' Reloading runs before unloading. A name appears in only one list per load, so
                ' the two collections do not overlap.
                If (loadXrefs.Count > 0) Then
                    xrefDb.ReloadXrefs(loadXrefs)
                End If

            End If

            If (XrefListLoaded.CheckedItems.Count > 0) Then
                If (unloadXrefs.Count > 0) Then
                    xrefDb.UnloadXrefs(unloadXrefs)
                End If
            End If

            ' Here we'll take action on the other linked files,
            ' including rasters, DWFs, DGNs, and PDFs

            Dim myDictionary As DBDictionary = CType(xrefTx.GetObject(xrefDb.NamedObjectsDictionaryId, OpenMode.ForWrite), DBDictionary)
            'Process again if images are found
            Dim imageDictName As String = "ACAD_IMAGE_DICT"
            ' Images can be loaded or unloaded here, because only images reach the unloaded list
            ' with an existing file. Each definition is opened for write so Load and Unload can
            ' change it.
            If myDictionary.Contains(imageDictName) Then
                Dim imgDictId As ObjectId = myDictionary.GetAt(imageDictName)
                Dim myImageDict As DBDictionary = CType(xrefTx.GetObject(imgDictId, OpenMode.ForWrite), DBDictionary)
                For Each entry As DBDictionaryEntry In myImageDict
                    Dim rasterDef As RasterImageDef = CType(xrefTx.GetObject(entry.Value, OpenMode.ForWrite), RasterImageDef)
                    Dim lastslash As Integer = rasterDef.ActiveFileName.LastIndexOf("\")
                    Dim imageBlockName As String = rasterDef.ActiveFileName.Remove(0, lastslash + 1)

                    If (XrefListUnloaded.CheckedItems.Count > 0) Then
                        For Each itm As String In XrefListUnloaded.CheckedItems
                            If itm = imageBlockName Then
                                ' A definition matched by several ticked items is loaded once per
                                ' match; the extra calls repeat the same state change.
                                rasterDef.Load()
                            End If
                        Next
                    End If
                    If (XrefListLoaded.CheckedItems.Count > 0) Then
                        For Each itm As String In XrefListLoaded.CheckedItems
                            If itm = imageBlockName Then
                                rasterDef.Unload(False)
                            End If
                        Next
                    End If
                Next
            End If

            'Process again if DWFs are found
            Dim DWFDictName As String = "ACAD_DWFDEFINITIONS"
            If myDictionary.Contains(DWFDictName) Then
                Dim DWFDictId As ObjectId = myDictionary.GetAt(DWFDictName)
                Dim myDWFDict As DBDictionary = CType(xrefTx.GetObject(DWFDictId, OpenMode.ForWrite), DBDictionary)
                For Each entry As DBDictionaryEntry In myDWFDict
                    Dim DWFDef As DwfDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForWrite), DwfDefinition)
                    Dim lastslash As Integer = DWFDef.ActiveFileName.LastIndexOf("\")
                    Dim DWFBlockName As String = DWFDef.ActiveFileName.Remove(0, lastslash + 1)

                    ' Underlays are only unloaded. After Unload, each persistent reactor that is a
                    ' DwfReference, meaning an attachment of this definition, is upgraded to write
                    ' and marked as graphics-modified so its display is redrawn.
                    If (XrefListLoaded.CheckedItems.Count > 0) Then
                        For Each itm As String In XrefListLoaded.CheckedItems
                            If itm = DWFBlockName Then
                                DWFDef.Unload()
                                Dim reactors As ObjectIdCollection = DWFDef.GetPersistentReactorIds()

                                For Each id As ObjectId In reactors
                                    Dim ent As DBObject
                                    ' Reactors can be objects of other types, so each is opened
                                    ' for read, its type is checked, and only matching references
                                    ' are upgraded.
                                    ent = xrefTx.GetObject(id, OpenMode.ForRead)
                                    If TypeOf ent Is DwfReference Then
                                        Dim DWFRef As DwfReference = TryCast(ent, DwfReference)
                                        DWFRef.UpgradeOpen()
                                        DWFRef.RecordGraphicsModified(True)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If

            'Process if PDFs are found
            Dim PDFDictName As String = "ACAD_PDFDEFINITIONS"
            ' Same unload-and-redraw steps as the DWF block above, with PdfReference as the
            ' attachment type.
            If myDictionary.Contains(PDFDictName) Then
                Dim PDFDictId As ObjectId = myDictionary.GetAt(PDFDictName)
                Dim myPDFDict As DBDictionary = CType(xrefTx.GetObject(PDFDictId, OpenMode.ForWrite), DBDictionary)
                For Each entry As DBDictionaryEntry In myPDFDict
                    Dim PDFDef As PdfDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForWrite), PdfDefinition)
                    Dim lastslash As Integer = PDFDef.ActiveFileName.LastIndexOf("\")
                    Dim PDFBlockName As String = PDFDef.ActiveFileName.Remove(0, lastslash + 1)

                    If (XrefListLoaded.CheckedItems.Count > 0) Then
                        For Each itm As String In XrefListLoaded.CheckedItems
                            If itm = PDFBlockName Then
                                PDFDef.Unload()
                                Dim reactors As ObjectIdCollection = PDFDef.GetPersistentReactorIds()

                                For Each id As ObjectId In reactors
                                    Dim ent As DBObject
                                    ent = xrefTx.GetObject(id, OpenMode.ForRead)
                                    If TypeOf ent Is PdfReference Then
                                        Dim PDFRef As PdfReference = TryCast(ent, PdfReference)
                                        PDFRef.UpgradeOpen()
                                        PDFRef.RecordGraphicsModified(True)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
            'Process if DGNs are found
            Dim DGNDictName As String = "ACAD_DGNDEFINITIONS"
            ' Same unload-and-redraw steps as the DWF and PDF blocks, with DgnReference as the
            ' attachment type.
            If myDictionary.Contains(DGNDictName) Then
                Dim DGNDictId As ObjectId = myDictionary.GetAt(DGNDictName)
                Dim myDGNDict As DBDictionary = CType(xrefTx.GetObject(DGNDictId, OpenMode.ForWrite), DBDictionary)
                For Each entry As DBDictionaryEntry In myDGNDict
                    Dim DGNDef As DgnDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForWrite), DgnDefinition)
                    Dim lastslash As Integer = DGNDef.ActiveFileName.LastIndexOf("\")
                    Dim DGNBlockName As String = DGNDef.ActiveFileName.Remove(0, lastslash + 1)

                    If (XrefListLoaded.CheckedItems.Count > 0) Then
                        For Each itm As String In XrefListLoaded.CheckedItems
                            If itm = DGNBlockName Then
                                DGNDef.Unload()
                                Dim reactors As ObjectIdCollection = DGNDef.GetPersistentReactorIds()

                                For Each id As ObjectId In reactors
                                    Dim ent As DBObject
                                    ent = xrefTx.GetObject(id, OpenMode.ForRead)
                                    If TypeOf ent Is DgnReference Then
                                        Dim DGNRef As DgnReference = TryCast(ent, DgnReference)
                                        DGNRef.UpgradeOpen()
                                        DGNRef.RecordGraphicsModified(True)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If

            ' Committed before saving so every reload, unload and graphics change is in the
            ' database when SaveAs writes it.
            xrefTx.Commit()

            If save Then
                ' CloseInput(True) reads all remaining objects into memory and releases the source
                ' file, which SaveAs needs before it can overwrite the same path it was read from.
                xrefDb.CloseInput(True)

                ' Overwrites the chosen drawing in place in the format named by DwgVersion.AC1027;
                ' with save set to False the changes stay only in memory and are lost when the
                ' caller disposes the database.
                xrefDb.SaveAs(hostPath, DwgVersion.AC1027)
            End If
        End Using

        'Report the number of references loaded and unloaded
        myLoadMsg = Nothing
        ' Counts come from the ticks, not from how many ids actually matched. Ticks in the loaded
        ' list are reported as unloaded, and ticks in the unloaded list as loaded.
        myUnloadMsg = Nothing
        If (XrefListLoaded.CheckedItems.Count > 0) Then
            If (XrefListLoaded.CheckedItems.Count = 1) Then
                myUnloadMsg = vbLf & XrefListLoaded.CheckedItems.Count & " reference unloaded "
            Else
                myUnloadMsg = vbLf & XrefListLoaded.CheckedItems.Count & " references unloaded "
            End If
        End If
        If (XrefListUnloaded.CheckedItems.Count > 0) Then
            If (XrefListUnloaded.CheckedItems.Count = 1) Then
                myLoadMsg = vbLf & XrefListUnloaded.CheckedItems.Count & " reference loaded "
            Else
                myLoadMsg = vbLf & XrefListUnloaded.CheckedItems.Count & " references loaded "
            End If
        End If
        ' Exactly one of these three messages shows when at least one list has ticks. Example: one
        ' loaded tick and three unloaded ticks give "1 reference unloaded and 3 references loaded
        ' in <path>", each count on its own line.
        If myLoadMsg Is Nothing Then
            MsgBox(myUnloadMsg & "in " & hostPath)
        End If
        If myUnloadMsg Is Nothing Then
            MsgBox(myLoadMsg & "in " & hostPath)
        End If
        If Not (myLoadMsg Is Nothing) And Not (myUnloadMsg Is Nothing) Then
            MsgBox(myUnloadMsg & "and " & myLoadMsg & "in " & hostPath)
        End If

    End Sub

    'Checks if the reference is loaded
    Private Function CheckXREFFile(ByVal xrefDb As Database, ByVal blockname As String) As Integer

        ' Example with host "C:\P\a\plan.dwg": PathName "grid.dwg" gives "C:\P\a\grid.dwg",
        ' "..\x\grid.dwg" gives "C:\P\a\..\x\grid.dwg", which File.Exists resolves, and
        ' "D:\lib\grid.dwg" is checked as is.
        Dim errorStatus As Integer = 0
        Dim refFound As Integer = 0

        ' Opened while the caller's transaction on the same database is still active, so this is a
        ' nested transaction; its objects close when it ends.
        Using xrefTx As Transaction = xrefDb.TransactionManager.StartTransaction()

            Dim btId As ObjectId = xrefDb.BlockTableId
            Dim bt As BlockTable = btId.GetObject(OpenMode.ForRead)
            refFound = 0
            For Each btrId As ObjectId In bt
                Dim btr As BlockTableRecord = btrId.GetObject(OpenMode.ForRead)
                If btr.IsFromExternalReference Then
                    'Process references with a matching name
                    If btr.Name = blockname Then
                        'Check block path for nested direcories
                        Dim blocknamePath As String = Nothing
                        Dim blockNameFilePath As String = btr.PathName
                        ' Same resolution rules as ConvertPaths: a relative (".\" or "..\") path
                        ' and a bare name go under the host folder, and any other path is used
                        ' as is.
                        If blockNameFilePath.Contains("\") Then
                            If blockNameFilePath.Contains(".\") Then
                                Dim pathRoot As String = System.IO.Path.GetDirectoryName(hostPath) + "\"
                                blocknamePath = pathRoot + blockNameFilePath
                            Else
                                blocknamePath = blockNameFilePath
                            End If
                        Else
                            Dim pathRoot As String = System.IO.Path.GetDirectoryName(hostPath) + "\"
                            blocknamePath = pathRoot + blockNameFilePath
                        End If

                        'If path is good process
                        If File.Exists(blocknamePath) Then
                            errorStatus = 0
                            refFound += 1
                        Else
                            errorStatus = 1
                            refFound += 1
                        End If
                    End If
                End If
            Next
            ' No xref record with this name, even though the graph listed the node, gives status
            ' 2, which the caller reports as an unreferenced xref.
            If refFound <= 0 Then
                errorStatus = 2
            End If

        End Using
        'Return file check status
        Return errorStatus

    End Function
    'Function processes the detection of nested references in all xrefs in the drawing
    Private Function GetNestedXREFParentFile(ByVal initialDb As Database, ByVal nestedBlockName As String) As String

        ' Search result: the untrimmed graph name of the top-level xref whose drawing attaches
        ' nestedBlockName directly, a name found by recursing into that drawing's own xrefs, or
        ' Nothing. If several xrefs qualify, the last one in graph order wins.
        Dim nestedBlockParent As String = Nothing
        Dim parentLastSlash As Integer = 0

        Using xrefTx As Transaction = initialDb.TransactionManager.StartTransaction()

            ' Each recursion level builds the graph of its own database and walks only its
            ' non-nested, non-unloaded nodes, reading each one's file from disk.
            Dim xrg As XrefGraph = initialDb.GetHostDwgXrefGraph(False)
            xrg.InitializeLifetimeService()
            If xrg.NumNodes > 0 Then
                Dim q As Integer = 0
                For q = 0 To xrg.NumNodes - 1
                    Dim xrgNode As XrefGraphNode = xrg.GetXrefNode(q)
                    Dim lastslash As Integer = xrgNode.Name.LastIndexOf("\")
                    Dim blockname As String = xrgNode.Name.Remove(0, lastslash + 1)
                    If (blockname <> docname) Then
                        If (Not xrgNode.IsNested AndAlso xrgNode.XrefStatus <> XrefStatus.Unloaded) Then
                            Dim btId As ObjectId = initialDb.BlockTableId
                            Dim bt As BlockTable = btId.GetObject(OpenMode.ForRead)
                            'Cycle through all XREFs
                            For Each btrId As ObjectId In bt
                                Dim btr As BlockTableRecord = btrId.GetObject(OpenMode.ForRead)
                                If btr.IsFromExternalReference Then
                                    If (btr.Name = blockname) Then

                                        ' The path is resolved against the drawing searched,
                                        ' at every recursion level.
                                        Dim blocknamePath As String = ConvertPaths(initialDb.Filename, btr.PathName)

                                        If File.Exists(blocknamePath) Then
                                            ' A fresh side database per candidate xref; it is
                                            ' disposed after the search below, including after any
                                            ' recursive call into it.
                                            Dim xrefdb As New Database(False, False)
                                            xrefdb.ReadDwgFile(blocknamePath, FileShare.Read, False, "")
                                            Dim xrg2 As XrefGraph = xrefdb.GetHostDwgXrefGraph(False)
                                            xrg2.InitializeLifetimeService()
                                            'Look in XREF modules for nested reference
                                            If xrg2.NumNodes > 0 Then
                                                Dim foundnested As Integer = 0
                                                Dim r As Integer = 0
                                                For r = 0 To xrg2.NumNodes - 1
                                                    Dim xrgNode2 As XrefGraphNode = xrg2.GetXrefNode(r)
                                                    Dim lastslash2 As Integer = xrgNode2.Name.LastIndexOf("\")
                                                    Dim blockname2 As String = xrgNode2.Name.Remove(0, lastslash2 + 1)
                                                    ' Skips nodes whose name contains the current xref's
                                                    ' block name, such as that drawing's own root node.
                                                    ' This is a substring test, so with btr.Name "grid"
                                                    ' a node "gridlines" is skipped as well.
                                                    If (blockname2.Contains(btr.Name) = False) Then
                                                        If (Not xrgNode2.IsNested) Then
                                                            If (blockname2 = nestedBlockName) Then
                                                                ' The parent recorded is the outer node's untrimmed
                                                                ' name at this level; a match does not stop the
                                                                ' loops, so a later match replaces it.
                                                                nestedBlockParent = xrgNode.Name
                                                                foundnested += 1
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                                ' Recursion happens only when this xref does not
                                                ' attach the name directly and no parent has been
                                                ' found yet, so a later miss keeps a found parent.
                                                If foundnested = 0 AndAlso nestedBlockParent Is Nothing Then
                                                    'Call new check on the reference if a parent file for the nested block was not found
                                                    nestedBlockParent = GetNestedXREFParentFile(xrefdb, nestedBlockName)
                                                End If
                                            End If
                                            xrefdb.Dispose()
                                        End If

                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End Using
        Return nestedBlockParent
    End Function
    'Function forces the refresh of XREF information for use with nested references
    Private Sub GetOtherNestedFiles(ByVal db As Database, ByVal i As Integer)
        'Load the next list of nested references
        Using xrefTx As Transaction = db.TransactionManager.StartTransaction()
            'Get the current graph
            Dim xrg As XrefGraph = db.GetHostDwgXrefGraph(False)
            ' Node i comes from the caller's graph of the same database, so the index is valid
            ' here as long as the file has not changed between the two graph builds.
            xrg.InitializeLifetimeService()

            If xrg.NumNodes > 0 Then
                ' A node with no xref block record of the same exact name, such as the root node,
                ' finds no match below and adds nothing.
                Dim node As XrefGraphNode = xrg.GetXrefNode(i)
                Dim btId As ObjectId = db.BlockTableId
                Dim bt As BlockTable = btId.GetObject(OpenMode.ForRead)
                'Cycle through the XREFs to get access to the next XREF
                For Each btrId As ObjectId In bt
                    Dim btr As BlockTableRecord = btrId.GetObject(OpenMode.ForRead)
                    If btr.IsFromExternalReference AndAlso btr.Name = node.Name Then
                        ' Resolved against db's own file, so at deeper levels a relative path is
                        ' taken from the folder of the xref that attaches it, not from the host.
                        Dim path As String = ConvertPaths(db.Filename, btr.PathName)
                        If File.Exists(path) Then
                            'Process the nested files within the XREF
                            Dim myAddlXREFdb As New Database(False, False)
                            myAddlXREFdb.ReadDwgFile(path, FileShare.Read, False, "")

                            ' Only non-DWG attachments of the nested drawing are listed here, all
                            ' as nested entries in the error list. Nested DWG xrefs reach the
                            ' lists through the host graph instead.
                            Dim myDictionary As DBDictionary = CType(xrefTx.GetObject(myAddlXREFdb.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary)
                            'Process images
                            Dim imageDictName As String = "ACAD_IMAGE_DICT"
                            If myDictionary.Contains(imageDictName) Then
                                Dim imageDictId As ObjectId = myDictionary.GetAt(imageDictName)
                                Dim imageDictionary As DBDictionary = CType(xrefTx.GetObject(imageDictId, OpenMode.ForRead), DBDictionary)
                                For Each entry As DBDictionaryEntry In imageDictionary
                                    Dim raster As RasterImageDef = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), RasterImageDef)
                                    Dim lastslash As Integer = raster.SourceFileName.LastIndexOf("\")
                                    Dim rastername As String = raster.SourceFileName.Remove(0, lastslash + 1)
                                    ' Example: nested xref "C:\P\xr\grid.dwg" with SourceFileName
                                    ' "img.png" checks "C:\P\xr\img.png".
                                    Dim imagePath As String = ConvertPaths(path, raster.SourceFileName)

                                    If File.Exists(imagePath) Then
                                        ' With tracking on, the suffix names btr.Name, the block
                                        ' name under which db attaches the drawing being searched;
                                        ' entries with and without the suffix are distinct texts
                                        ' for CheckErrorList.
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(rastername + " (Nested Reference)") = False Then
                                                ErrorList.Items.Add(rastername + " (Nested Reference)")
                                            End If
                                        Else
                                            If CheckErrorList(rastername + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(rastername + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]")
                                            End If
                                        End If
                                    Else
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(rastername + " (Nested Reference - File Not Found)") = False Then
                                                ErrorList.Items.Add(rastername + " (Nested Reference - File Not Found)")
                                            End If
                                        Else
                                            If CheckErrorList(rastername + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(rastername + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]")
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            Dim DWFDictName As String = "ACAD_DWFDEFINITIONS"
                            If myDictionary.Contains(DWFDictName) Then
                                Dim DWFDictId As ObjectId = myDictionary.GetAt(DWFDictName)
                                Dim DWFDict As DBDictionary = CType(xrefTx.GetObject(DWFDictId, OpenMode.ForRead), DBDictionary)
                                For Each entry As DBDictionaryEntry In DWFDict
                                    Dim DWFDef As DwfDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), DwfDefinition)
                                    Dim DWFLastSlash As Integer = DWFDef.SourceFileName.LastIndexOf("\")
                                    Dim DWFBlockName As String = DWFDef.SourceFileName.Remove(0, DWFLastSlash + 1)
                                    ' Same nested listing as images, for DWF underlays, with the
                                    ' path resolved against the nested xref's file.
                                    Dim DWFPath As String = ConvertPaths(path, DWFDef.SourceFileName)

                                    If File.Exists(DWFPath) Then
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(DWFBlockName + " (Nested Reference)") = False Then
                                                ErrorList.Items.Add(DWFBlockName + " (Nested Reference)")
                                            End If
                                        Else
                                            If CheckErrorList(DWFBlockName + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(DWFBlockName + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]")
                                            End If
                                        End If
                                    Else
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(DWFBlockName + " (Nested Reference - File Not Found)") = False Then
                                                ErrorList.Items.Add(DWFBlockName + " (Nested Reference - File Not Found)")
                                            End If
                                        Else
                                            If CheckErrorList(DWFBlockName + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(DWFBlockName + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]")
                                            End If

                                        End If
                                    End If
                                Next
                            End If

                            Dim PDFDictName As String = "ACAD_PDFDEFINITIONS"
                            If myDictionary.Contains(PDFDictName) Then
                                Dim PDFDictId As ObjectId = myDictionary.GetAt(PDFDictName)
                                Dim PDFDict As DBDictionary = CType(xrefTx.GetObject(PDFDictId, OpenMode.ForRead), DBDictionary)
                                For Each entry As DBDictionaryEntry In PDFDict
                                    Dim PDFDef As PdfDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), PdfDefinition)
                                    Dim PDFLastSlash As Integer = PDFDef.SourceFileName.LastIndexOf("\")
                                    Dim PDFBlockName As String = PDFDef.SourceFileName.Remove(0, PDFLastSlash + 1)
                                    ' Same nested listing as images and DWFs, for PDF underlays.
                                    Dim PDFPath As String = ConvertPaths(path, PDFDef.SourceFileName)

                                    If File.Exists(PDFPath) Then
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(PDFBlockName + " (Nested Reference)") = False Then
                                                ErrorList.Items.Add(PDFBlockName + " (Nested Reference)")
                                            End If
                                        Else
                                            If CheckErrorList(PDFBlockName + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(PDFBlockName + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]")
                                            End If
                                        End If
                                    Else
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(PDFBlockName + " (Nested Reference - File Not Found)") = False Then
                                                ErrorList.Items.Add(PDFBlockName + " (Nested Reference - File Not Found)")
                                            End If
                                        Else
                                            If CheckErrorList(PDFBlockName + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(PDFBlockName + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]")
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            Dim DGNDictName As String = "ACAD_DGNDEFINITIONS"
                            If myDictionary.Contains(DGNDictName) Then
                                Dim DGNDictId As ObjectId = myDictionary.GetAt(DGNDictName)
                                Dim DGNDict As DBDictionary = CType(xrefTx.GetObject(DGNDictId, OpenMode.ForRead), DBDictionary)
                                For Each entry As DBDictionaryEntry In DGNDict
                                    Dim DGNDef As DgnDefinition = CType(xrefTx.GetObject(entry.Value, OpenMode.ForRead), DgnDefinition)
                                    Dim DGNLastSlash As Integer = DGNDef.SourceFileName.LastIndexOf("\")
                                    Dim DGNBlockName As String = DGNDef.SourceFileName.Remove(0, DGNLastSlash + 1)
                                    ' Same nested listing as the other kinds, for DGN underlays.
                                    Dim DGNPath As String = ConvertPaths(path, DGNDef.SourceFileName)

                                    If File.Exists(DGNPath) Then
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(DGNBlockName + " (Nested Reference)") = False Then
                                                ErrorList.Items.Add(DGNBlockName + " (Nested Reference)")
                                            End If
                                        Else
                                            If CheckErrorList(DGNBlockName + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(DGNBlockName + " (Nested Reference)" + " - [Parent File: " + btr.Name + " ]")
                                            End If
                                        End If
                                    Else
                                        If (chbxTrack.Checked = False) Then
                                            If CheckErrorList(DGNBlockName + " (Nested Reference - File Not Found)") = False Then
                                                ErrorList.Items.Add(DGNBlockName + " (Nested Reference - File Not Found)")
                                            End If
                                        Else
                                            If CheckErrorList(DGNBlockName + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]") = False Then
                                                ErrorList.Items.Add(DGNBlockName + " (Nested Reference - File Not Found)" + " - [Parent File: " + btr.Name + " ]")
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            'Process any other internal nested references
                            Dim xrgAddl As XrefGraph = myAddlXREFdb.GetHostDwgXrefGraph(False)
                            xrgAddl.InitializeLifetimeService()

                            ' Each node of the nested drawing's graph is searched in turn, so
                            ' every level of the reference tree is walked. A drawing reached along
                            ' several routes is read again each time, and CheckErrorList keeps the
                            ' resulting entries from repeating.
                            If xrgAddl.NumNodes > 0 Then
                                Dim r As Integer = 0
                                For r = 0 To xrgAddl.NumNodes - 1
                                    Call GetOtherNestedFiles(myAddlXREFdb, r)
                                Next
                            End If

                            ' Disposed only after the recursive calls finish, since they use this
                            ' database and its graph.
                            myAddlXREFdb.Dispose()

                        End If
                    End If
                Next
            End If
        End Using
    End Sub
    'Function to convert paths between two files
    Private Function ConvertPaths(ByVal mainpath As String, ByVal objectpath As String) As String
        ' Worked example with mainpath "C:\P\a\plan.dwg": "x.png" becomes "C:\P\a\x.png",
        ' ".\i\x.png" becomes "C:\P\a\.\i\x.png", "..\i\x.png" becomes "C:\P\a\..\i\x.png", and
        ' "D:\i\x.png" is returned unchanged.
        Dim newPath As String = Nothing
        Dim pathRoot As String = Nothing

        ' Only backslashes are examined, so a path written with forward slashes counts as a bare
        ' name and is joined to the main file's folder.
        If objectpath.Contains("\") Then
            If objectpath.Contains(".\") Then
                pathRoot = System.IO.Path.GetDirectoryName(mainpath) + "\"
                newPath = pathRoot + objectpath
            Else
                newPath = objectpath
            End If
        Else
            pathRoot = System.IO.Path.GetDirectoryName(mainpath) + "\"
            newPath = pathRoot + objectpath
        End If

        Return newPath
    End Function
    'Function checks to see if a reference has been added to the error list yet or not
    Private Function CheckErrorList(ByVal strg As String) As Boolean
        ' Scans every item with no early exit, so building a list of n entries costs on the order
        ' of n squared comparisons; an empty list returns False.
        Dim found As Boolean = False
        For Each itm In ErrorList.Items
            If itm = strg Then
                found = True
            End If
        Next
        Return found
    End Function

    'This function opens the selected drawing in the MELMEVEX_XREFOpenDrawing command
    <CommandMethod("MELMEVEX_XREFOpenDrawing", CommandFlags.Session)> _
    Public Shared Sub Open()
        ' CommandFlags.Session runs the command in the application context, which
        ' DocumentCollection.Open needs to open and switch documents. The False argument opens the
        ' drawing for editing rather than read-only.
        Dim docs As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' File.Exists returns False for Nothing, so running the command before any file was chosen
        ' writes the error message instead of opening anything.
        If File.Exists(hostPath) Then
            docs.Open(hostPath, False)
        Else
            docs.MdiActiveDocument.Editor.WriteMessage("File " + hostPath + " does not exist, error opening document... ")
        End If
    End Sub

End Class
