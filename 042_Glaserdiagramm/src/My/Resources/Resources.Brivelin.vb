Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Glaserdiagramm.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die äquiv. Luftschichtdicke ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_aequiv_Luftschichtdicke() As String
            Get
                Return ResourceManager.GetString("Beschriftung_aequiv_Luftschichtdicke", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die an der Wandinnenseite ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_An_der_Wandinnenseite() As String
            Get
                Return ResourceManager.GetString("Beschriftung_An_der_Wandinnenseite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Anteil ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Anteil() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Anteil", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Außenseite ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Aussenseite() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Aussenseite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Dampfdruck ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Dampfdruck() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Dampfdruck", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Dampfteildruckkurve ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Dampfteildruckkurve() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Dampfteildruckkurve", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Dicke ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Dicke() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Dicke", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Diffusionsdiagramm - Tauperiode ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Diffusionsdiagramm_Tauperiode() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Diffusionsdiagramm_Tauperiode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Diffusionsdiagramm - Verdunstungsperiode ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Diffusionsdiagramm_Verdunstungsperiode() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Diffusionsdiagramm_Verdunstungsperiode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Erfüllt ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Erfuellt() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Erfuellt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die a ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Fall_a() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Fall_a", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die b ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Fall_b() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Fall_b", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die c ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Fall_c() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Fall_c", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die d ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Fall_d() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Fall_d", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Feuchtigkeit am ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Feuchtigkeit_am() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Feuchtigkeit_am", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Innenseite ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Innenseite() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Innenseite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Nicht Erfüllt ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Nicht_Erfuellt() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Nicht_Erfuellt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Nr. ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Nr() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Nr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sättigungsdampfdruck ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Saettigungsdampfdruck() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Saettigungsdampfdruck", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Sättigungskurve ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Saettigungskurve() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Saettigungskurve", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Schichtbereich ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Schichtbereich() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Schichtbereich", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Tauperiode ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Tauperiode() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Tauperiode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Temp ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Temp() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Temp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Temperaturverlauf ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Temperaturverlauf() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Temperaturverlauf", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Temperaturverlauf im Schichtaufbau ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Temperaturverlauf_im_Schichtaufbau() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Temperaturverlauf_im_Schichtaufbau", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die U-Wert ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_U_Wert() As String
            Get
                Return ResourceManager.GetString("Beschriftung_U_Wert", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Übergang von Schicht ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Uebergang_von_Schicht() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Uebergang_von_Schicht", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verdunstungsperiode ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_Verdunstungsperiode() As String
            Get
                Return ResourceManager.GetString("Beschriftung_Verdunstungsperiode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ZU Schicht ähnelt.
        '''</summary>
        Friend ReadOnly Property Beschriftung_zu_Schicht() As String
            Get
                Return ResourceManager.GetString("Beschriftung_zu_Schicht", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Maximale Anzahl ähnelt.
        '''</summary>
        Friend ReadOnly Property Meldung_max_Anzahl() As String
            Get
                Return ResourceManager.GetString("Meldung_max_Anzahl", resourceCulture)
            End Get
        End Property
    End Module
End Namespace

Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Glaserdiagramm.My.MySettings
            Get
                Return Global.Glaserdiagramm.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
