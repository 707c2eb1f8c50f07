Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Brivelin.Plugins.C1Assistent.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_10_Auskragende_Geschossdecke() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_10_Auskragende_Geschossdecke", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_11_zurueckspringende_Geschossdecke() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_11_zurueckspringende_Geschossdecke", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_12_Balkonplatte() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_12_Balkonplatte", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_13_Fensterbruestung() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_13_Fensterbruestung", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_14_Fensterlaibung() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_14_Fensterlaibung", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_15_Fenstersturz() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_15_Fenstersturz", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_16_Rollladenkasten_Wand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_16_Rollladenkasten_Wand", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_17_Rollladenkasten_Fenster() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_17_Rollladenkasten_Fenster", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_18_Giebelwand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_18_Giebelwand", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_19_Ortgang() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_19_Ortgang", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_2_Kellerboden() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_2_Kellerboden", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_20_Flachdach() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_20_Flachdach", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_21_Pfettendach() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_21_Pfettendach", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_22_Sparrendach() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_22_Sparrendach", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_23_Pultdach() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_23_Pultdach", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_24_Gaube() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_24_Gaube", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_25_Dachflaechenfenster() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_25_Dachflaechenfenster", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_26_Lichtkuppeln() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_26_Lichtkuppeln", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_27_First() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_27_First", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_3_Bodenplatte_auf_Erdreich() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_3_Bodenplatte_auf_Erdreich", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_4_Kellerwandeinbindung() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_4_Kellerwandeinbindung", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_5_Kellerdecke() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_5_Kellerdecke", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_6_Tiefgaragendecke() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_6_Tiefgaragendecke", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_7_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_7_1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_7_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_7_2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_7_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_7_3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_7_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_7_4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_7_5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_7_5", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_7_6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_7_6", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_7_7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_7_7", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_8_Terrasse() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_8_Terrasse", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_9_Geschossdecke() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_9_Geschossdecke", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Attika() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Attika", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Balkon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Balkon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property BBl2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BBl2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bruestung() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bruestung", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Decke() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Decke", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Foldergreen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Foldergreen", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Innenwand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Innenwand", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Katalog() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Katalog", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Keller() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Keller", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Kellerdecke() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Kellerdecke", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Laibung() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Laibung", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_1() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_10() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_10", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_100() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_100", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_005_unbeheizt() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_005_unbeheizt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_006() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_006", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_007() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_007", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_007_unbeheizt() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_007_unbeheizt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_008() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_008", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_010() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_010", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_010_unbeheizt() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_010_unbeheizt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_011() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_011", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_012() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_012", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_012_unbeheizt() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_012_unbeheizt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_013() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_013", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_014() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_014", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_101_014_unbeheizt() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_101_014_unbeheizt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_006() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_006", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_007() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_007", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_008() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_008", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_102_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_102_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_006() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_006", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_007() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_007", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_008() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_008", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_010() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_010", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_011() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_011", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_012() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_012", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_013() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_013", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_014() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_014", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_015() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_015", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_103_016() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_103_016", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_104_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_104_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_104_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_104_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_104_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_104_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_104_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_104_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_104_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_104_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_105_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_105_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_006() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_006", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_007() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_007", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_008() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_008", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_010() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_010", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_011() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_011", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_107_012() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_107_012", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_006() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_006", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_007() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_007", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_008() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_008", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_010() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_010", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_011() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_011", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_012() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_012", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_013() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_013", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_014() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_014", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_015() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_015", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_016() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_016", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_017() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_017", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_018() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_018", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_019() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_019", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_020() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_020", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_021() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_021", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_022() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_022", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_023() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_023", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_024() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_024", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_025() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_025", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_026() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_026", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_027() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_027", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_108_028() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_108_028", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_006() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_006", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_007() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_007", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_008() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_008", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_010() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_010", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_011() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_011", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_012() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_012", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_013() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_013", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_014() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_014", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_015() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_015", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_016() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_016", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_017() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_017", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_018() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_018", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_109_019() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_109_019", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_11() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_11", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_110() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_110", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_111() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_111", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_001() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_001", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_002() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_002", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_003() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_003", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_004() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_004", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_005() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_006() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_006", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_007() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_007", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_008() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_008", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_010() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_010", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_011() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_011", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_012() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_012", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_013() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_013", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_014() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_014", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_015() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_015", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_016() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_016", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_017() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_017", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_018() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_018", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_116_019() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_116_019", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_119_009() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_119_009", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_119_020() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_119_020", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_119_021() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_119_021", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_119_031() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_119_031", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_120() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_120", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_121() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_121", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_122() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_122", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_123() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_123", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_130() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_130", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_131() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_131", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_132() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_132", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_133() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_133", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_140() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_140", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_141() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_141", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_142() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_142", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_143() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_143", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_144() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_144", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_2() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_20() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_20", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_21() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_21", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_22() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_22", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_3() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_30() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_30", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_31() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_31", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_32() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_32", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_4() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_40() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_40", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_41() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_41", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_42() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_42", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_43() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_43", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_44() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_44", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_45() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_45", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_50() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_50", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_51() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_51", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_52() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_52", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_53() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_53", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_54() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_54", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_55() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_55", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_60() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_60", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_61() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_61", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_62() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_62", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_63() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_63", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_64() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_64", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_65() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_65", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_70() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_70", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_71() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_71", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_72() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_72", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_73() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_73", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_80() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_80", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_81() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_81", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_82() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_82", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_83() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_83", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_84() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_84", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_85() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_85", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_90() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_90", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_91() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_91", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_92() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_92", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Name_Auswahl_93() As String
            Get
                Return ResourceManager.GetString("Name_Auswahl_93", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Ortgang() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ortgang", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Pfettendach() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Pfettendach", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Rollladenkasten() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Rollladenkasten", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sohle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sohle", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sparrendach() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sparrendach", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sturz() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sturz", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Terassenfenster() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Terassenfenster", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_Auswahl_Vorlage() As String
            Get
                Return ResourceManager.GetString("Text_Auswahl_Vorlage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_Beheizt() As String
            Get
                Return ResourceManager.GetString("Text_Beheizt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_Materialauswahl() As String
            Get
                Return ResourceManager.GetString("Text_Materialauswahl", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Aussen_1() As String
            Get
                Return ResourceManager.GetString("Text_RB_Aussen_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Aussen_2() As String
            Get
                Return ResourceManager.GetString("Text_RB_Aussen_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Erdreich_1() As String
            Get
                Return ResourceManager.GetString("Text_RB_Erdreich_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Erdreich_2() As String
            Get
                Return ResourceManager.GetString("Text_RB_Erdreich_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Erdreich_3() As String
            Get
                Return ResourceManager.GetString("Text_RB_Erdreich_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Innen_1() As String
            Get
                Return ResourceManager.GetString("Text_RB_Innen_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Innen_2() As String
            Get
                Return ResourceManager.GetString("Text_RB_Innen_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Innen_3() As String
            Get
                Return ResourceManager.GetString("Text_RB_Innen_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Unbeheizt_1() As String
            Get
                Return ResourceManager.GetString("Text_RB_Unbeheizt_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Unbeheizt_2() As String
            Get
                Return ResourceManager.GetString("Text_RB_Unbeheizt_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_RB_Unbeheizt_3() As String
            Get
                Return ResourceManager.GetString("Text_RB_Unbeheizt_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Text_Unbeheizt() As String
            Get
                Return ResourceManager.GetString("Text_Unbeheizt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Y() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Y", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
