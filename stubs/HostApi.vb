' Stand-in for the CAD host's API: only the members that the plug-in calls, doing their work plainly
' on one drawing per run (HostApplicationServices.WorkingDatabase), which the host runner fills and lists.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly GlobalName As String
        Public Sub New(name As String)
            GlobalName = name
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        Public Shared ReadOnly DocumentManager As New DocumentCollection
    End Class
    Public Class DocumentCollection
        Public ReadOnly MdiActiveDocument As New Document
    End Class
    Public Class Document
        Public ReadOnly Editor As New EditorInput.Editor
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        OK
        Cancel
    End Enum
    Public Class PromptEntityOptions
        Public ReadOnly Message As String
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class
    Public Class PromptEntityResult
        Public Status As PromptStatus
        Public ObjectId As DatabaseServices.ObjectId
    End Class
    Public Class Editor
        ' The pick is the next typed line: an object's id, or an empty line to cancel.
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Console.Write(options.Message)
            Dim line = Console.ReadLine()
            If String.IsNullOrWhiteSpace(line) Then Return New PromptEntityResult With {.Status = PromptStatus.Cancel}
            Return New PromptEntityResult With {.Status = PromptStatus.OK, .ObjectId = New DatabaseServices.ObjectId(CInt(line))}
        End Function
        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum
    Public Structure ObjectId
        Public ReadOnly Value As Integer
        Public Sub New(value As Integer)
            Me.Value = value
        End Sub
    End Structure
    Public Class DBObject
        Public ObjectId As ObjectId
        Public IsWriteEnabled As Boolean
        Public Sub AssertWriteEnabled()
            ' This stub throws InvalidOperationException, whereas the host throws its own runtime
            ' exception carrying the eNotOpenForWrite status.
            If Not IsWriteEnabled Then Throw New InvalidOperationException("Not open for write")
        End Sub
    End Class
    Public Class Entity
        Inherits DBObject
    End Class
    Public Class Polyline
        Inherits Entity
        Public Vertices As String()
        Public Overrides Function ToString() As String
            Return "Polyline " & String.Join(" ", Vertices)
        End Function
    End Class
    Public Class HostApplicationServices
        Public Shared WorkingDatabase As Database
    End Class
    Public Class Database
        Public ReadOnly Objects As New SortedDictionary(Of Integer, DBObject)
        Public ReadOnly TransactionManager As New TransactionManager
        Private lastId As Integer
        Public Function Add(o As DBObject) As ObjectId
            ' Ids here are consecutive integers starting at 1 in each new Database, so the first
            ' object added is 1; the host's ObjectIds are not numbered this way.
            lastId += 1
            o.ObjectId = New ObjectId(lastId)
            Objects.Add(o.ObjectId.Value, o)
            Return o.ObjectId
        End Function
    End Class
    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class
    ' No undo: what a command changes stands whether it commits or not.
    Public Class Transaction
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Dim o = HostApplicationServices.WorkingDatabase.Objects(id.Value)
            ' The write flag stays set on the object after Commit or Dispose, since neither does
            ' anything here, whereas the host closes an object when its transaction ends.
            o.IsWriteEnabled = mode = OpenMode.ForWrite
            Return o
        End Function
        Public Sub Commit()
        End Sub
        Public Sub Dispose()
        End Sub
    End Class
End Namespace

Namespace Autodesk.Civil.ApplicationServices
    Public Class CivilApplication
        Public Shared ReadOnly Property ActiveDocument As New CivilDocument
    End Class
    Public Class CivilDocument
        Public ReadOnly Property Database As Database
            Get
                Return HostApplicationServices.WorkingDatabase
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.Civil.DatabaseServices
    Public Class Entity
        Inherits AutoCAD.DatabaseServices.Entity
    End Class
End Namespace

Namespace Autodesk.Civil.Land.DatabaseServices
    Public Class PolylineOptions
        Public AddCurvesBetweenTangents As Boolean
        Public EraseExistingEntities As Boolean
        Public PlineId As ObjectId
    End Class
    Public Class AlignmentStyle
        Inherits DBObject
        Public Name As String
        Public Overrides Function ToString() As String
            Return "Alignment style " & Name
        End Function
    End Class
    Public Class DesignSpeed
        Public Station, Value As Double
        Public Comment As String
    End Class
    Public Class DesignSpeedCollection
        Inherits List(Of DesignSpeed)
        Public Owner As DBObject
        Public Overloads Function Add(station As Double, speed As Double) As DesignSpeed
            Owner.AssertWriteEnabled()
            Dim d As New DesignSpeed With {.Station = station, .Value = speed}
            Add(d)
            Return d
        End Function
    End Class
    Public Class Alignment
        Inherits Civil.DatabaseServices.Entity
        Public Name, Site, Layer, LabelSet As String
        Public Vertices As String()
        Public AddCurvesBetweenTangents As Boolean
        Public ParentId As ObjectId
        Public Offset As Double
        Public StyleId As ObjectId
        Public ReadOnly DesignSpeeds As New DesignSpeedCollection With {.Owner = Me}
        Private useSpeed As Boolean
        Public Property UseDesignSpeed As Boolean
            Get
                Return useSpeed
            End Get
            Set(value As Boolean)
                AssertWriteEnabled()
                useSpeed = value
            End Set
        End Property

        Public Shared Function Create(doc As CivilDocument, options As PolylineOptions, name As String, siteName As String,
                                      layerName As String, styleName As String, labelSetName As String) As ObjectId
            Dim db = doc.Database
            Dim pline = CType(db.Objects(options.PlineId.Value), Polyline)
            Dim style = db.Objects.Values.OfType(Of AlignmentStyle).FirstOrDefault(Function(s) s.Name = styleName)
            If style Is Nothing Then style = New AlignmentStyle With {.Name = styleName} : db.Add(style)
            ' The polyline is dropped from Objects outright, so LIST no longer shows it, whereas
            ' the host only marks an erased object as erased.
            If options.EraseExistingEntities Then db.Objects.Remove(pline.ObjectId.Value)
            Return db.Add(New Alignment With {.Name = name, .Site = siteName, .Layer = layerName, .StyleId = style.ObjectId,
                .LabelSet = labelSetName, .Vertices = pline.Vertices, .AddCurvesBetweenTangents = options.AddCurvesBetweenTangents})
        End Function

        Public Shared Function CreateOffsetAlignment(name As String, parentId As ObjectId, offset As Double, styleId As ObjectId) As ObjectId
            Dim db = HostApplicationServices.WorkingDatabase
            Dim parent = CType(db.Objects(parentId.Value), Alignment)
            Return db.Add(New Alignment With {.Name = name, .ParentId = parentId, .Offset = offset, .StyleId = styleId,
                .Site = parent.Site, .Layer = parent.Layer})
        End Function

        Public Overrides Function ToString() As String
            Dim style = CType(HostApplicationServices.WorkingDatabase.Objects(StyleId.Value), AlignmentStyle)
            Dim s = $"Alignment {Name}; site {Site}; layer {Layer}; style {style.Name}"
            If Vertices IsNot Nothing Then s &= $"; label set {LabelSet}; vertices {String.Join(" ", Vertices)}; curves between tangents {AddCurvesBetweenTangents}"
            If ParentId.Value <> 0 Then s &= $"; parent {ParentId.Value}; offset {Offset}"
            For Each d In DesignSpeeds
                s &= $"; design speed {d.Value} at {d.Station} ({d.Comment})"
            Next
            Return s & $"; UseDesignSpeed {UseDesignSpeed}"
        End Function
    End Class
End Namespace
