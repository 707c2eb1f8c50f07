' Adds a heat-bridge catalogue category with two tools to the host's tool palette, and each tool
' opens a modal dialog. The constructor builds the shared image list and large-image dictionary,
' then subscribes to document-manager and document events. Initialize runs after the constructor
' because it reads the image indices the constructor sets. It creates the category and its two
' tools, hands the category to the host and gets the plugin's configuration category. Images,
' indices and settings live in shared fields, so each new instance overwrites the values left by
' the previous one.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports Torvolio.CyCore
Imports Torvolio.CyCore.PlugIn
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Controls
Imports Torvolio.CyPlugIn
Imports Torvolio.PrilaZo
Imports Torvolio.PrilaZo.Configuration
Imports Brivelin.Plugins.C1Assistent

Namespace Global.Brivelin.Plugins.Projektverwaltung
    Public Class Projektverwaltung
        Implements IPlugIn
#Region "Constructor"

        Private Timer1 As System.Windows.Forms.Timer

#End Region

        ''' <summary>
        ''' Indices returned by ImageList.Images.Add in the constructor: 0 for ImageProjekt and 1
        ''' for ImageBB2, since the list starts empty. The same numbers key the large-image
        ''' dictionary, so each small icon is paired with its large one.
        ''' </summary>
        Private Shared ImageProjekt, ImageBB2 As Integer
        Private Shared imageList As ImageList
        Private Shared imageListLarge As CategoryToolsData.LargeImageDic
        ''' <summary>
        ''' Configuration category returned by the host in Initialize; because the field is shared,
        ''' the last initialized instance's result is the one kept.
        ''' </summary>
        Private Shared settings As CyConfigCategory

#Region "IPlugIn implementierung"

        ''' <summary>
        ''' A fresh identifier is generated per instance, so category and tool IDs differ each time
        ''' the plugin is constructed and cannot be stored across runs.
        ''' </summary>
        Private Guid0 As Guid = Guid.NewGuid()
        Private Guid1 As Guid = Guid.NewGuid()
        Private Guid2 As Guid = Guid.NewGuid()
        Private Guid3 As Guid = Guid.NewGuid()
        Private Guid4 As Guid = Guid.NewGuid()
        Private Guid5 As Guid = Guid.NewGuid()

        Private _name As String = "Projektverwaltung"
        Private _description As String = "Projektverwaltung"
        Private _author As String = "Musterfirma GmbH"
        ''' <summary>
        ''' Application.ProductVersion reports the running application's product version rather than
        ''' this plugin assembly's version.
        ''' </summary>
        Private _version As String = System.Windows.Forms.Application.ProductVersion
        Private plugInHost As IPlugInHost = Nothing
        Private catToolData As CategoryToolsData = Nothing


        Private catTestListView As CatalogCategoryListView

        Public ReadOnly Property Description() As String Implements IPlugIn.Description
            Get
                Return _description
            End Get
        End Property

        Public ReadOnly Property Author() As String Implements IPlugIn.Author
            Get
                Return _author
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IPlugIn.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Version() As String Implements IPlugIn.Version
            Get
                Return _version
            End Get
        End Property

        Public Overridable Sub Dispose() Implements IPlugIn.Dispose
        End Sub

        Public Sub New()
            imageList = New ImageList
            ' Magenta is the transparency key, so magenta pixels in the resource bitmaps are drawn
            ' as transparent.
            imageList.TransparentColor = Color.Magenta
            imageList.Images.Clear()
            ' Images.Add returns the index of the added image, which the category and tools later
            ' use as their icon reference.
            ImageProjekt = imageList.Images.Add(My.Resources.Katalog, Color.Magenta)
            ImageBB2 = imageList.Images.Add(My.Resources.BBl2, Color.Magenta)
            ' The large variants are keyed by the same indices as the small list, so a single
            ' ImageIndex selects both sizes.
            imageListLarge = New CategoryToolsData.LargeImageDic()
            imageListLarge.Add(ImageProjekt, My.Resources.Katalog)
            imageListLarge.Add(ImageBB2, My.Resources.BBl2)

            'DocumentComponent:
            AddHandler CyCore.Application.DocManager.DocumentLoaded, AddressOf DokumentWurdeGelesen
            AddHandler CyCore.Application.DocManager.DocumentClosing, AddressOf DokumentWirdGeschlossen
            AddHandler CyCore.Application.DocManager.DocumentWriting, AddressOf DokumentWirdGespeichert
            AddHandler CyCore.Application.DocManager.DocumentCreated, AddressOf DokumentNeu
            ' These events are reached through the Document type rather than an instance, so the
            ' handlers are attached once per plugin instance, independent of any particular open
            ' document.
            AddHandler Document.InsertedObjects, AddressOf BauteilInserted
            AddHandler Document.InsertingObjects, AddressOf BauteilInserting
            AddHandler Document.RemovedObjects, AddressOf RemovedObjects
            AddHandler Document.SelectedObjectsChanged, AddressOf SelectedObjectsChanged
        End Sub

        Public Sub Initialize(ByVal plugInHost As IPlugInHost) Implements IPlugIn.Initialize

            '***
            '*** Register Category
            '***
            Me.plugInHost = plugInHost

            catToolData = New CategoryToolsData(Guid0)
            catToolData.CategoryPlugIn = Me
            catToolData.CategoryAndToolsImageList = imageList
            catToolData.CategoryAndToolsImageListLarge = imageListLarge
            catToolData.CategoryImageIndex = ImageProjekt
            catToolData.CategoryName = "Wärmebrückendateien"
            catToolData.CategoryToolTipText = catToolData.CategoryName
            catToolData.DocumentRelated = False
            catToolData.CategoryTools = New CyCore.PlugIn.ToolsDataList
            ' The category built under Guid1 is the one passed to CategoryAddTools below, and both
            ' tools are added to its CategoryTools list.
            catToolData = New CategoryToolsData(Guid1)
            catToolData.CategoryPlugIn = Me
            catToolData.CategoryAndToolsImageList = imageList
            catToolData.CategoryAndToolsImageListLarge = imageListLarge
            catToolData.CategoryImageIndex = ImageProjekt
            catToolData.CategoryName = "Dynamischer Wärmebrückenkatalog"
            catToolData.CategoryToolTipText = catToolData.CategoryName
            catToolData.DocumentRelated = False
            catToolData.CategoryTools = New CyCore.PlugIn.ToolsDataList

            ' A simple tool with an empty SubOrHowTools list; its icon index points into the
            ' category's image list, here ImageProjekt (0).
            Dim toolData As New ToolsData(Guid2)
            toolData.ToolName = "Dynamischer Wärmebrückenkatalog"
            toolData.ToolType = CyCore.PlugIn.ToolsData.TypeOfTool.simpleTool
            toolData.ToolImageIndex = ImageProjekt
            toolData.ToolTipText = toolData.ToolName
            toolData.SubOrHowTools = New ToolsDataList()
            toolData.ToolClickHandler = AddressOf Auswahl_Bereich_Click
            catToolData.CategoryTools.Add(toolData)
            ' Built the same way as the first tool, but it uses ImageBB2 (1) as its icon and
            ' Beiblatt2_Click as its handler.
            Dim toolData5 As New ToolsData(Guid5)
            toolData5.ToolName = "DIN 4108 - Beiblatt 2"
            toolData5.ToolType = ToolsData.TypeOfTool.simpleTool
            toolData5.ToolImageIndex = ImageBB2
            toolData5.ToolTipText = toolData5.ToolName
            toolData5.SubOrHowTools = New ToolsDataList()
            toolData5.ToolClickHandler = AddressOf Beiblatt2_Click
            catToolData.CategoryTools.Add(toolData5)

            ' The category is handed to the host only after both tools are in its list.
            Me.plugInHost.CategoryAddTools(catToolData)
            settings = Me.plugInHost.RegisterConfigCategory(Me)


        End Sub

        Private Sub Auswahl_Bereich_Click(ByVal activeView As IView, ByVal parentToolID As Guid)
            ' Using disposes the form as soon as ShowDialog returns; the active view and parent
            ' tool ID are not used.
            Using f As New Form_Waermebruecke_Bereich_Auswahl
                f.ShowDialog()
            End Using
        End Sub

        Private Sub ScriptControl_Click(ByVal activeView As IView, ByVal parentToolID As Guid)
        End Sub

        Private Sub Beiblatt2_Click(ByVal activeView As IView, ByVal parentToolID As Guid)
            ' Opens the Beiblatt 2 form modally and disposes it when it closes.
            Using f As New Form_Beiblatt2
                f.ShowDialog()
            End Using
        End Sub


#End Region
#Region "DocmanEvents"
        Private Sub DokumentNeu(ByVal args As DocumentEventArgs)
        End Sub
        Private Sub DokumentWirdGespeichert(ByVal args As DocumentCancelEventArgs)
        End Sub
        Private Sub DokumentWirdGeschlossen(ByVal args As DocumentCancelEventArgs)
        End Sub
        Private Sub DokumentWurdeGelesen(ByVal args As DocumentEventArgs)
        End Sub
#End Region

#Region "Bauteiltest"

        ''' <summary>
        ''' Receives the sending document and the inserted objects; the constructor attaches it to
        ''' the shared InsertedObjects event.
        ''' </summary>
        Private Sub BauteilInserted(ByVal sender As Document, ByVal e As InsertObjectsEventArgs)

        End Sub

        ''' <summary>
        ''' Attached to InsertingObjects, which the host raises for objects about to be inserted,
        ''' before BauteilInserted is raised for them.
        ''' </summary>
        Private Sub BauteilInserting(ByVal sender As Document, ByVal e As InsertObjectsEventArgs)

        End Sub


        Private Sub RemovedObjects(ByVal sender As Document, ByVal e As RemoveObjectsEventArgs)

        End Sub

        ''' <summary>
        ''' Unlike the object handlers above, this one gets only DocumentEventArgs and no sender,
        ''' matching the SelectedObjectsChanged signature.
        ''' </summary>
        Private Sub SelectedObjectsChanged(ByVal e As DocumentEventArgs)

        End Sub

#End Region
    End Class
End Namespace
