' Stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.DatabaseServices). AutoCAD is the host program
' that loads the plug-in; it is not rebuilt here, and this holds only what the plug-in calls. Its
' drawings are plain text files, named *.dwg like real ones (README: "Stand-in drawings"):
'   STAND-IN DRAWING
'   XREF|A|.\A.dwg|Loaded
'   IMAGE|.\site.png|Loaded
'   DWF|plan.dwf|Loaded      (and PDF, DGN lines alike; Unloaded for the other status)

Namespace Global.Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Enum XrefStatus
        Resolved
        Unloaded
    End Enum

    Public Enum DwgVersion
        AC1027
    End Enum

    ''' <summary>Points at an object of any database.</summary>
    Public Structure ObjectId
        Private ReadOnly target As DBObject

        Friend Sub New(target As DBObject)
            Me.target = target
        End Sub

        Public Function GetObject(mode As OpenMode) As DBObject
            Return target
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
    End Class

    Public Class DBObject
        Friend ReadOnly Reactors As New ObjectIdCollection

        Friend ReadOnly Property Id As ObjectId
            Get
                Return New ObjectId(Me)
            End Get
        End Property

        Public Function GetPersistentReactorIds() As ObjectIdCollection
            Return Reactors
        End Function

        ' Objects are not locked here, so opening one for write needs nothing.
        Public Sub UpgradeOpen()
        End Sub
    End Class

    Public Structure DBDictionaryEntry
        Friend ReadOnly Key As String
        Public ReadOnly Value As ObjectId

        Friend Sub New(key As String, value As ObjectId)
            Me.Key = key
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>Entries by name, enumerated as DBDictionaryEntry in the order they were added.</summary>
    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable

        Friend ReadOnly Entries As New List(Of DBDictionaryEntry)

        Public Function Contains(entryName As String) As Boolean
            Return Entries.Exists(Function(e) e.Key = entryName)
        End Function

        Public Function GetAt(entryName As String) As ObjectId
            Return Entries.Find(Function(e) e.Key = entryName).Value
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entries.GetEnumerator()
        End Function
    End Class

    ''' <summary>Enumerates the ids of its records: here one xref record a XREF line.</summary>
    Public Class BlockTable
        Inherits DBObject
        Implements IEnumerable

        Friend ReadOnly Records As New List(Of ObjectId)

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Records.GetEnumerator()
        End Function
    End Class

    Public Class BlockTableRecord
        Inherits DBObject

        Public Property Name As String
        Public Property PathName As String
        Friend Loaded As Boolean

        Public ReadOnly Property IsFromExternalReference As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>An attached file: an image, or an underlay's definition. Kind is its line's first field.</summary>
    Public MustInherit Class FileDefinition
        Inherits DBObject

        Friend Kind As String
        Friend StoredPath As String
        Friend IsOn As Boolean

        Public ReadOnly Property SourceFileName As String
            Get
                Return StoredPath
            End Get
        End Property

        Public ReadOnly Property ActiveFileName As String
            Get
                Return StoredPath
            End Get
        End Property
    End Class

    Public Class RasterImageDef
        Inherits FileDefinition

        Public ReadOnly Property IsLoaded As Boolean
            Get
                Return IsOn
            End Get
        End Property

        Public Sub Load()
            IsOn = True
        End Sub

        Public Sub Unload(modifyDatabase As Boolean)
            IsOn = False
        End Sub
    End Class

    Public MustInherit Class UnderlayDefinition
        Inherits FileDefinition

        Public ReadOnly Property Loaded As Boolean
            Get
                Return IsOn
            End Get
        End Property

        Public Sub Unload()
            IsOn = False
        End Sub
    End Class

    Public Class DwfDefinition
        Inherits UnderlayDefinition
    End Class

    Public Class PdfDefinition
        Inherits UnderlayDefinition
    End Class

    Public Class DgnDefinition
        Inherits UnderlayDefinition
    End Class

    Public MustInherit Class UnderlayReference
        Inherits DBObject

        ' Nothing is drawn here, so there is no display to refresh.
        Public Sub RecordGraphicsModified(setModified As Boolean)
        End Sub
    End Class

    Public Class DwfReference
        Inherits UnderlayReference
    End Class

    Public Class PdfReference
        Inherits UnderlayReference
    End Class

    Public Class DgnReference
        Inherits UnderlayReference
    End Class

    Public Class XrefGraph
        Inherits MarshalByRefObject

        Friend ReadOnly Nodes As New List(Of XrefGraphNode)

        Public ReadOnly Property NumNodes As Integer
            Get
                Return Nodes.Count
            End Get
        End Property

        Public Function GetXrefNode(index As Integer) As XrefGraphNode
            Return Nodes(index)
        End Function
    End Class

    Public Class XrefGraphNode
        Friend Sub New(name As String, isNested As Boolean, status As XrefStatus)
            Me.Name = name
            Me.IsNested = isNested
            XrefStatus = status
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property IsNested As Boolean
        Public ReadOnly Property XrefStatus As XrefStatus
    End Class

    ''' <summary>Changes apply to the objects at once, so a transaction only hands them out.</summary>
    Public Class Transaction
        Implements IDisposable

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return id.GetObject(mode)
        End Function

        Public Sub Commit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    Public Class Database
        Implements IDisposable

        Private Const Header As String = "STAND-IN DRAWING"
        ' The named objects dictionary's entry for each kind of attached file.
        Private Shared ReadOnly DictionaryNames As New Dictionary(Of String, String) From {
            {"IMAGE", "ACAD_IMAGE_DICT"}, {"DWF", "ACAD_DWFDEFINITIONS"},
            {"PDF", "ACAD_PDFDEFINITIONS"}, {"DGN", "ACAD_DGNDEFINITIONS"}}

        ''' <summary>The file the drawing was read from; ReadDwgFile sets its field _Filename.</summary>
        Public ReadOnly Property Filename As String
        Private ReadOnly blockTable As New BlockTable
        Private ReadOnly namedObjects As New DBDictionary

        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
        End Sub

        Public ReadOnly Property TransactionManager As New TransactionManager

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return blockTable.Id
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return namedObjects.Id
            End Get
        End Property

        ''' <summary>Reads the whole drawing, so the file is free again when this returns.</summary>
        Public Sub ReadDwgFile(path As String, fileSharing As FileShare, allowCPConversion As Boolean, password As String)
            Dim lines As New List(Of String)
            Using reader As New StreamReader(File.Open(path, FileMode.Open, FileAccess.Read, fileSharing))
                Do While reader.Peek() >= 0
                    lines.Add(reader.ReadLine())
                Loop
            End Using
            If lines.Count = 0 OrElse lines(0) <> Header Then
                Throw New Runtime.Exception("eBadDwgHeader: " & path & " is not a drawing")
            End If
            _Filename = path.Replace("\"c, IO.Path.DirectorySeparatorChar)
            For Each line As String In lines.Skip(1)
                Dim field As String() = line.Split("|"c)
                Dim loaded As Boolean = field(field.Length - 1) = "Loaded"
                If field(0) = "XREF" Then
                    blockTable.Records.Add(New BlockTableRecord With {.Name = field(1), .PathName = field(2), .Loaded = loaded}.Id)
                ElseIf DictionaryNames.ContainsKey(field(0)) Then
                    Dim definition As FileDefinition = Nothing
                    Dim reference As UnderlayReference = Nothing
                    Select Case field(0)
                        Case "IMAGE" : definition = New RasterImageDef
                        Case "DWF" : definition = New DwfDefinition : reference = New DwfReference
                        Case "PDF" : definition = New PdfDefinition : reference = New PdfReference
                        Case "DGN" : definition = New DgnDefinition : reference = New DgnReference
                    End Select
                    definition.Kind = field(0)
                    definition.StoredPath = field(1)
                    definition.IsOn = loaded
                    If reference IsNot Nothing Then definition.Reactors.Add(reference.Id)
                    Dim dictionaryName As String = DictionaryNames(field(0))
                    If Not namedObjects.Contains(dictionaryName) Then
                        namedObjects.Entries.Add(New DBDictionaryEntry(dictionaryName, New DBDictionary().Id))
                    End If
                    Dim dictionary As DBDictionary = namedObjects.GetAt(dictionaryName).GetObject(OpenMode.ForWrite)
                    dictionary.Entries.Add(New DBDictionaryEntry(field(1), definition.Id))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Node 0 is this drawing, by its file name; then its xrefs; then, below each loaded xref
        ''' whose file is found, the xrefs that file holds, and so on down, as nested nodes.
        ''' </summary>
        Public Function GetHostDwgXrefGraph(includeGhosts As Boolean) As XrefGraph
            Dim graph As New XrefGraph
            graph.Nodes.Add(New XrefGraphNode(IO.Path.GetFileName(Filename), False, XrefStatus.Resolved))
            AddXrefNodes(graph, False)
            Return graph
        End Function

        ' Adds a node for each xref not yet in the graph, then goes down into those of them that are
        ' loaded and found; a name met again is not followed twice.
        Private Sub AddXrefNodes(graph As XrefGraph, nested As Boolean)
            Dim added As New List(Of BlockTableRecord)
            For Each id As ObjectId In blockTable
                Dim record As BlockTableRecord = id.GetObject(OpenMode.ForRead)
                If Not graph.Nodes.Exists(Function(node) node.Name = record.Name) Then
                    graph.Nodes.Add(New XrefGraphNode(record.Name, nested, If(record.Loaded, XrefStatus.Resolved, XrefStatus.Unloaded)))
                    added.Add(record)
                End If
            Next
            For Each record As BlockTableRecord In added
                Dim xrefFile As String = Resolve(record.PathName)
                If record.Loaded AndAlso File.Exists(xrefFile) Then
                    Dim xref As New Database(False, True)
                    xref.ReadDwgFile(xrefFile, FileShare.Read, False, "")
                    xref.AddXrefNodes(graph, True)
                End If
            Next
        End Sub

        ''' <summary>A stored path against this drawing's folder, with backslashes read as separators.</summary>
        Private Function Resolve(storedPath As String) As String
            Return IO.Path.Combine(IO.Path.GetDirectoryName(Filename), storedPath.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End Function

        Public Sub ReloadXrefs(xrefIds As ObjectIdCollection)
            For Each id As ObjectId In xrefIds
                CType(id.GetObject(OpenMode.ForWrite), BlockTableRecord).Loaded = True
            Next
        End Sub

        Public Sub UnloadXrefs(xrefIds As ObjectIdCollection)
            For Each id As ObjectId In xrefIds
                CType(id.GetObject(OpenMode.ForWrite), BlockTableRecord).Loaded = False
            Next
        End Sub

        ' ReadDwgFile has already read all and let the file go.
        Public Sub CloseInput(closeFile As Boolean)
        End Sub

        ''' <summary>Writes the drawing back in the same format.</summary>
        Public Sub SaveAs(path As String, version As DwgVersion)
            Dim lines As New List(Of String) From {Header}
            For Each id As ObjectId In blockTable
                Dim record As BlockTableRecord = id.GetObject(OpenMode.ForRead)
                lines.Add(String.Join("|", "XREF", record.Name, record.PathName, Status(record.Loaded)))
            Next
            For Each dictionary As DBDictionaryEntry In namedObjects
                For Each entry As DBDictionaryEntry In CType(dictionary.Value.GetObject(OpenMode.ForRead), DBDictionary)
                    Dim definition As FileDefinition = entry.Value.GetObject(OpenMode.ForRead)
                    lines.Add(String.Join("|", definition.Kind, definition.StoredPath, Status(definition.IsOn)))
                Next
            Next
            File.WriteAllLines(path, lines)
        End Sub

        Private Shared Function Status(loaded As Boolean) As String
            Return If(loaded, "Loaded", "Unloaded")
        End Function

        ' Nothing is held open once the drawing has been read.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
