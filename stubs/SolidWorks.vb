' Stand-in for the CAD system's API (SolidWorks interop assemblies and SolidWorksTools), which
' cannot be had here. It holds only the types and members that FenbeLor calls, over an in-memory
' model that the caller (a test, the example host) builds. On Windows with the CAD system
' installed, its real interop assemblies replace this file.

Namespace SolidWorks.Interop.swconst
    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swCustomInfoType_e
        swCustomInfoText = 30
    End Enum

    Public Enum swCommandItemType_e
        swMenuItem = 1
        swToolbarItem = 2
    End Enum
End Namespace

Namespace SolidWorks.Interop.swpublished
    Public Interface SwAddin
        Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface
End Namespace

Namespace SolidWorksTools
    <AttributeUsage(AttributeTargets.Class)> _
    Public Class SwAddinAttribute
        Inherits Attribute
        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class
End Namespace

Namespace SolidWorksTools.File
    ' Hands out the add-in's icon files; the stand-in has no images of its own to release.
    Public Class BitmapHandler
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace SolidWorks.Interop.sldworks
    Public Class MenuItem
        Public DocumentType As Integer
        Public Path As String
        Public Callback As String
        Public EnableMethod As String
    End Class

    ' The application: revision, documents, menus, command manager and callback info.
    Public Class SldWorks
        Private ReadOnly revision As String
        Public ActiveDoc As Object
        Public ReadOnly Documents As New List(Of ModelDocument)
        Public ReadOnly MenuItems As New List(Of MenuItem)
        Public ReadOnly Frame As Frame
        Public ReadOnly CommandManager As New CommandManager
        Public CallbackObject As Object

        Public Sub New(ByVal revisionNumber As String)
            revision = revisionNumber
            Frame = New Frame(Me)
        End Sub

        Public Function RevisionNumber() As String
            Return revision
        End Function

        Public Function SetAddinCallbackInfo(ByVal moduleHandle As Integer, ByVal callbacks As Object, ByVal cookie As Integer) As Boolean
            ' Here the module handle and cookie are ignored and the answer is always True, whereas
            ' the CAD system ties the callback object to the add-in's cookie.
            CallbackObject = callbacks
            Return True
        End Function

        Public Function GetCommandManager(ByVal cookie As Integer) As CommandManager
            ' Every cookie gets the one shared CommandManager here, whereas the CAD system hands
            ' each add-in its own command manager for its cookie.
            Return CommandManager
        End Function

        Public Function GetOpenDocumentByName(ByVal name As String) As Object
            Return Documents.Find(Function(d) String.Equals(d.GetPathName(), name, StringComparison.OrdinalIgnoreCase))
        End Function

        ' The menu item string is "Item@Menu"; an empty item creates the menu itself.
        Public Function AddMenuItem3(ByVal docType As Integer, ByVal cookie As Integer, ByVal menuItem As String, ByVal position As Integer, ByVal callback As String, ByVal enableMethod As String, ByVal hint As String, ByVal bitmap As String) As Integer
            ' Position, hint and bitmap are ignored here, and each item is appended in call order
            ' and answered with its list index, whereas the CAD system places the item at the
            ' given position and shows the hint and bitmap.
            MenuItems.Add(New MenuItem With {.DocumentType = docType, .Path = menuItem, .Callback = callback, .EnableMethod = enableMethod})
            Return MenuItems.Count - 1
        End Function

        Public Function RemoveMenu(ByVal docType As Integer, ByVal menuItem As String, ByVal callback As String) As Boolean
            ' The callback argument is ignored here, and every entry with the same document type
            ' and path is removed, duplicates included.
            Return MenuItems.RemoveAll(Function(m) m.DocumentType = docType And m.Path = menuItem) > 0
        End Function
    End Class

    Public Class Frame
        Private ReadOnly app As SldWorks

        Public Sub New(ByVal owner As SldWorks)
            app = owner
        End Sub

        Public Function GetSubMenus(ByVal docType As Integer, ByVal menu As String) As Object
            Dim names As New List(Of String)
            For Each m In app.MenuItems
                Dim parts = m.Path.Split("@"c)
                If m.DocumentType = docType AndAlso parts.Length = 2 AndAlso parts(0) <> "" AndAlso parts(1) = menu Then names.Add(parts(0))
            Next
            Return names.ToArray()
        End Function

        Public Function GetSubMenuCount(ByVal docType As Integer, ByVal menu As String) As Integer
            Return CType(GetSubMenus(docType, menu), String()).Length
        End Function
    End Class

    Public Interface ICommandManager
        Function GetGroupDataFromRegistry(ByVal userID As Integer, ByRef data As Object) As Boolean
        Function CreateCommandGroup2(ByVal userID As Integer, ByVal title As String, ByVal toolTip As String, ByVal hint As String, ByVal position As Integer, ByVal ignorePreviousVersion As Boolean, ByRef errors As Integer) As CommandGroup
        Function RemoveCommandGroup(ByVal userID As Integer) As Boolean
    End Interface

    ' Groups by user ID; SavedIDs holds what the host's registry keeps of each group's items.
    Public Class CommandManager
        Implements ICommandManager
        Public ReadOnly Groups As New Dictionary(Of Integer, CommandGroup)
        Public ReadOnly SavedIDs As New Dictionary(Of Integer, Integer())

        Public Function GetGroupDataFromRegistry(ByVal userID As Integer, ByRef data As Object) As Boolean Implements ICommandManager.GetGroupDataFromRegistry
            If Not SavedIDs.ContainsKey(userID) Then Return False
            data = SavedIDs(userID)
            Return True
        End Function

        Public Function CreateCommandGroup2(ByVal userID As Integer, ByVal title As String, ByVal toolTip As String, ByVal hint As String, ByVal position As Integer, ByVal ignorePreviousVersion As Boolean, ByRef errors As Integer) As CommandGroup Implements ICommandManager.CreateCommandGroup2
            ' Tool tip, hint and position are ignored and errors is never set, unlike the CAD
            ' system, which reports failures through errors; a repeated userID simply replaces the
            ' old group here.
            Dim group As New CommandGroup With {.Title = title, .IgnoredPrevious = ignorePreviousVersion}
            Groups(userID) = group
            Return group
        End Function

        Public Function RemoveCommandGroup(ByVal userID As Integer) As Boolean Implements ICommandManager.RemoveCommandGroup
            Return Groups.Remove(userID)
        End Function
    End Class

    Public Class CommandItem
        Public Name As String
        Public Callback As String
        Public EnableMethod As String
    End Class

    Public Class CommandGroup
        Public Title As String
        Public IgnoredPrevious As Boolean
        Public LargeIconList As String
        Public SmallIconList As String
        Public LargeMainIcon As String
        Public SmallMainIcon As String
        Public HasToolbar As Boolean
        Public HasMenu As Boolean
        Public Activated As Boolean
        Public ReadOnly Items As New List(Of CommandItem)

        Public Function AddCommandItem2(ByVal name As String, ByVal position As Integer, ByVal hint As String, ByVal toolTip As String, ByVal imageListIndex As Integer, ByVal callback As String, ByVal enableMethod As String, ByVal userID As Integer, ByVal menuTBOption As Integer) As Integer
            ' Only the name and the two callback names are kept; position, hint, tool tip, image
            ' index, user ID and the menu or toolbar option are ignored, unlike in the CAD system.
            Items.Add(New CommandItem With {.Name = name, .Callback = callback, .EnableMethod = enableMethod})
            Return Items.Count - 1
        End Function

        Public Function Activate() As Boolean
            ' Only a flag is set here; the CAD system builds the group's menu and toolbar when it
            ' is activated.
            Activated = True
            Return True
        End Function
    End Class

    Public Interface IModelDoc
        Function GetPathName() As String
    End Interface

    Public Interface ModelDoc2
        Function [GetType]() As Integer
        Function GetPathName() As String
        ReadOnly Property FeatureManager As FeatureManager
        ReadOnly Property ConfigurationManager As ConfigurationManager
        ReadOnly Property Extension As ModelDocExtension
        Function GetConfigurationByName(ByVal name As String) As Object
    End Interface

    Public Interface DrawingDoc
        Function GetCurrentSheet() As Object
        Function FirstFeature() As Object
        Function GetFirstView() As Object
    End Interface

    Public Interface AssemblyDoc
        Function GetLightWeightComponentCount() As Integer
    End Interface

    Public Class FeatureManager
    End Class

    ' A part: path, type, configurations and the file-level custom properties.
    Public Class ModelDocument
        Implements ModelDoc2, IModelDoc
        Private ReadOnly path As String
        Private ReadOnly docType As Integer
        Private ReadOnly features As New FeatureManager
        Public ReadOnly Configurations As New ConfigurationManager
        Public ReadOnly Extension As New ModelDocExtension

        Public Sub New(ByVal pathName As String, ByVal type As Integer, ByVal ParamArray configurationNames As String())
            path = pathName
            docType = type
            For Each name In configurationNames
                Configurations.Add(name)
            Next
        End Sub

        Private Function DocumentType() As Integer Implements ModelDoc2.GetType
            Return docType
        End Function

        Public Function GetPathName() As String Implements ModelDoc2.GetPathName, IModelDoc.GetPathName
            Return path
        End Function

        Private ReadOnly Property FeatureMgr As FeatureManager Implements ModelDoc2.FeatureManager
            Get
                Return features
            End Get
        End Property

        Private ReadOnly Property ConfigMgr As ConfigurationManager Implements ModelDoc2.ConfigurationManager
            Get
                Return Configurations
            End Get
        End Property

        Private ReadOnly Property DocumentExtension As ModelDocExtension Implements ModelDoc2.Extension
            Get
                Return Extension
            End Get
        End Property

        Public Function GetConfigurationByName(ByVal name As String) As Object Implements ModelDoc2.GetConfigurationByName
            Return Configurations.All.Find(Function(c) c.Name = name)
        End Function
    End Class

    Public Class AssemblyDocument
        Inherits ModelDocument
        Implements AssemblyDoc
        Public LightWeightComponents As Integer

        Public Sub New(ByVal pathName As String)
            MyBase.New(pathName, swconst.swDocumentTypes_e.swDocASSEMBLY, "Default")
        End Sub

        Public Function GetLightWeightComponentCount() As Integer Implements AssemblyDoc.GetLightWeightComponentCount
            Return LightWeightComponents
        End Function
    End Class

    ' A drawing: its feature chain, its sheets with the current one, and its view chain.
    Public Class DrawingDocument
        Inherits ModelDocument
        Implements DrawingDoc
        Public ReadOnly Features As New List(Of Feature)
        Public ReadOnly Views As New List(Of View)
        Public CurrentSheet As Sheet

        Public Sub New(ByVal pathName As String, ByVal sheetName As String)
            MyBase.New(pathName, swconst.swDocumentTypes_e.swDocDRAWING)
            CurrentSheet = New Sheet(sheetName)
        End Sub

        Public Function AddFeature(ByVal feature As Feature) As Feature
            If Features.Count > 0 Then Features(Features.Count - 1).NextFeature = feature
            Features.Add(feature)
            Return feature
        End Function

        Public Function AddView(ByVal view As View) As View
            If Views.Count > 0 Then Views(Views.Count - 1).NextView = view
            Views.Add(view)
            Return view
        End Function

        Public Function GetCurrentSheet() As Object Implements DrawingDoc.GetCurrentSheet
            Return CurrentSheet
        End Function

        Public Function FirstFeature() As Object Implements DrawingDoc.FirstFeature
            Return If(Features.Count > 0, Features(0), Nothing)
        End Function

        Public Function GetFirstView() As Object Implements DrawingDoc.GetFirstView
            Return If(Views.Count > 0, Views(0), Nothing)
        End Function
    End Class

    Public Class Sheet
        Private ReadOnly sheetName As String

        Public Sub New(ByVal name As String)
            sheetName = name
        End Sub

        Public Function GetName() As String
            Return sheetName
        End Function
    End Class

    ' A view: its name, the document it shows and the tables placed on it.
    Public Class View
        Private ReadOnly viewName As String
        Public ReadOnly ReferencedDocument As Object
        Public ReadOnly Tables As New List(Of BomTable)
        Public NextView As View

        Public Sub New(ByVal name As String, ByVal document As Object)
            viewName = name
            ReferencedDocument = document
        End Sub

        Public Function AddTable(ByVal table As BomTable) As BomTable
            If Tables.Count > 0 Then Tables(Tables.Count - 1).NextTable = table
            Tables.Add(table)
            Return table
        End Function

        Public Function GetName2() As String
            Return viewName
        End Function

        Public Function GetFirstTableAnnotation() As Object
            Return If(Tables.Count > 0, Tables(0), Nothing)
        End Function

        Public Function GetNextView() As Object
            Return NextView
        End Function
    End Class

    Public Class Feature
        Public ReadOnly Property Name As String
        Private ReadOnly typeName As String
        Private ReadOnly specific As Object
        Public NextFeature As Feature

        Public Sub New(ByVal featureName As String, ByVal type As String, ByVal specificFeature As Object)
            Name = featureName
            typeName = type
            specific = specificFeature
        End Sub

        Public Function GetTypeName2() As String
            Return typeName
        End Function

        Public Function GetSpecificFeature2() As Object
            Return specific
        End Function

        Public Function GetNextFeature() As Object
            Return NextFeature
        End Function
    End Class

    ' A BOM feature: the tables it shows and the path of the assembly it lists.
    Public Class BomFeature
        Public ReadOnly Tables As New List(Of BomTable)
        Private ReadOnly modelName As String

        Public Sub New(ByVal referencedModelName As String)
            modelName = referencedModelName
        End Sub

        Public Function GetTableAnnotations() As Object
            Return If(Tables.Count > 0, Tables.ToArray(), Nothing)
        End Function

        Public Function GetReferencedModelName() As String
            Return modelName
        End Function
    End Class

    Public Class Annotation
        Private ReadOnly annotationName As String

        Public Sub New(ByVal name As String)
            annotationName = name
        End Sub

        Public Function GetName() As String
            Return annotationName
        End Function
    End Class

    Public Interface TableAnnotation
        ReadOnly Property ColumnCount As Integer
        ReadOnly Property RowCount As Integer
        Function GetHeaderStyle() As Integer
        ReadOnly Property DisplayedText(ByVal row As Integer, ByVal column As Integer) As String
        Function GetNext() As TableAnnotation
        Function GetAnnotation() As Annotation
    End Interface

    Public Interface BomTableAnnotation
        Function GetModelPathNames(ByVal row As Integer, ByRef itemNumber As String, ByRef partNumber As String) As Object
        Function GetComponents(ByVal row As Integer) As Object
    End Interface

    ' A BOM table: header style (0 none, 1 top, 2 bottom), its cells row by row, and for each
    ' row the model paths and components it lists.
    Public Class BomTable
        Implements TableAnnotation, BomTableAnnotation
        Private ReadOnly cells As String()()
        Private ReadOnly headerStyle As Integer
        Private ReadOnly annotation As Annotation
        Public ReadOnly ModelPaths As New Dictionary(Of Integer, String())
        Public ReadOnly Components As New Dictionary(Of Integer, Component2())
        Public NextTable As BomTable

        Public Sub New(ByVal name As String, ByVal header As Integer, ByVal ParamArray rows As String()())
            annotation = New Annotation(name)
            headerStyle = header
            cells = rows
        End Sub

        Public ReadOnly Property ColumnCount As Integer Implements TableAnnotation.ColumnCount
            Get
                Return cells(0).Length
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer Implements TableAnnotation.RowCount
            Get
                Return cells.Length
            End Get
        End Property

        Public Function GetHeaderStyle() As Integer Implements TableAnnotation.GetHeaderStyle
            Return headerStyle
        End Function

        Public ReadOnly Property DisplayedText(ByVal row As Integer, ByVal column As Integer) As String Implements TableAnnotation.DisplayedText
            Get
                Return cells(row)(column)
            End Get
        End Property

        Public Function GetNext() As TableAnnotation Implements TableAnnotation.GetNext
            Return NextTable
        End Function

        Public Function GetAnnotation() As Annotation Implements TableAnnotation.GetAnnotation
            Return annotation
        End Function

        Public Function GetModelPathNames(ByVal row As Integer, ByRef itemNumber As String, ByRef partNumber As String) As Object Implements BomTableAnnotation.GetModelPathNames
            ' ItemNumber and partNumber are never filled here, unlike the CAD system, which
            ' returns both for the row; a row with no entry gives Nothing.
            Return If(ModelPaths.ContainsKey(row), ModelPaths(row), Nothing)
        End Function

        Public Function GetComponents(ByVal row As Integer) As Object Implements BomTableAnnotation.GetComponents
            Return If(Components.ContainsKey(row), Components(row), Nothing)
        End Function
    End Class

    Public Class Component2
        Public ReadOnly Property ReferencedConfiguration As String
        Private ReadOnly pathName As String

        Public Sub New(ByVal modelPath As String, ByVal configurationName As String)
            pathName = modelPath
            ReferencedConfiguration = configurationName
        End Sub

        Public Function GetPathName() As String
            Return pathName
        End Function
    End Class

    Public Class ConfigurationManager
        Public ReadOnly All As New List(Of Configuration)
        Public ActiveConfiguration As Configuration

        Public Sub Add(ByVal name As String)
            All.Add(New Configuration With {.Name = name})
            If ActiveConfiguration Is Nothing Then ActiveConfiguration = All(0)
        End Sub
    End Class

    Public Class Configuration
        Public Name As String
        Public ReadOnly CustomPropertyManager As New CustomPropertyManager
    End Class

    Public Class ModelDocExtension
        Private ReadOnly fileProperties As New CustomPropertyManager

        ' The empty configuration name stands for the file-level properties.
        Public ReadOnly Property CustomPropertyManager(ByVal configName As String) As CustomPropertyManager
            Get
                ' Any named configuration gives Nothing here, whereas the CAD system returns that
                ' configuration's own property manager.
                Return If(configName = "", fileProperties, Nothing)
            End Get
        End Property
    End Class

    Public Class CustomPropertyManager
        Public ReadOnly Values As New Dictionary(Of String, String)

        ' Answers 1 when the name is new, 0 when it exists already and keeps its value.
        Public Function Add2(ByVal name As String, ByVal type As Integer, ByVal value As String) As Integer
            If Values.ContainsKey(name) Then Return 0
            Values(name) = value
            Return 1
        End Function

        Public Function [Set](ByVal name As String, ByVal value As String) As Integer
            Values(name) = value
            Return 0
        End Function
    End Class
End Namespace
