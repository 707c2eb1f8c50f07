' Declares the designer-managed half of a Windows Forms dialog: the control fields it lays out,
' plus the private state the dialog works on. Strict and explicit typing are switched on, so every
' field below must carry a declared type and no late-bound conversion is allowed. The state falls
' into four groups: arrays that let material selectors and thickness inputs be handled by index,
' material name strings, eleven template groups of six values each (colour, text, two Psi values,
' two f values), and coordinate arrays for the template geometry. None of these fields is
' initialised at its declaration, so each starts as Nothing, zero, False or an empty Color until
' something assigns it.
Option Explicit On
Option Strict On

Imports System.Windows.Forms


Imports Torvolio.PrilaZo
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form still releases its window handle and child
        ' controls even if disposing the component container throws.
        Try
            ' The Nothing check covers a container that was never created; the contained
            ' components are released only when disposing is True, that is, on an explicit Dispose
            ' and not from the finalizer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers attach to these controls through Handles clauses, and the
    ''' handlers follow the control when the field is reassigned.
    ''' </summary>
    Friend WithEvents Button_WB_erstellen As System.Windows.Forms.Button
    Friend WithEvents PictureBox_Vorschau As System.Windows.Forms.PictureBox
    Friend WithEvents Button_Vorschau As System.Windows.Forms.Button
    Friend WithEvents Auswahl_Vorlage As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Auswahl_Vorlage As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can read and change the
    ''' controls directly without marshalling.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Ten thickness inputs, declared from slot 10 down to slot 1; together with the ten
    ''' Nummer_Material labels they give the form ten material slots.
    ''' </summary>
    Friend WithEvents Dicke_Material_10 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_9 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_8 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_7 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Dicke_Material_1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Berechnungsart As System.Windows.Forms.Label
    Friend WithEvents Auswahl_Berechungsart As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' One label per thickness slot, numbered the same way from 1 to 10, so slot n pairs
    ''' Nummer_Material_n with Dicke_Material_n.
    ''' </summary>
    Friend WithEvents Nummer_Material_10 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_9 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_8 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_7 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_6 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_5 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_4 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_3 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_2 As System.Windows.Forms.Label
    Friend WithEvents Nummer_Material_1 As System.Windows.Forms.Label
    Friend WithEvents Panel_Form As System.Windows.Forms.Panel
    ''' <summary>
    ''' The numeric inputs for Neigung, Hausbreite, Abseite, Erdanschuettung, Korrekturfaktor and
    ''' Rollladennische are each paired with the label declared directly after them.
    ''' </summary>
    Friend WithEvents Wert_Neigung As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Neigung As System.Windows.Forms.Label
    Friend WithEvents Wert_Hausbreite As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Hausbreite As System.Windows.Forms.Label
    Friend WithEvents Wert_Abseite As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Abseite As System.Windows.Forms.Label
    Friend WithEvents Wert_Erdanschuettung As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Erdanschuettung As System.Windows.Forms.Label
    Friend WithEvents Wert_Korrekturfaktor As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Korrekturfaktor As System.Windows.Forms.Label
    Friend WithEvents Wert_Rollladennische As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Rollladennische As System.Windows.Forms.Label
    Friend WithEvents Button_Abbrechen As System.Windows.Forms.Button
    Friend WithEvents Auswahl_Berechnung_Starten As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Dim at class level makes this field Private to the form, the same as the explicitly Private
    ''' fields below.
    ''' </summary>
    Dim Bild_Vorschau As Detail_Vorschau

    '------------------------------------------------------------------------------------------------------
    ' --- Textanzeige ---
    '------------------------------------------------------------------------------------------------------
    Dim Beschriftung As Boolean '* Anzeige der Punktbeschriftung an-/abschalten

    ' -------------------------------------------------------------------------------------------------------------------------
    '-- unverändert --
    ' -------------------------------------------------------------------------------------------------------------------------

    Private Const PI As Double = Math.PI


    '------------------------------------------------------------------------------------------------------
    ' --- Sonderfall: Materialauswahl nur für Eingabemaske ---
    '------------------------------------------------------------------------------------------------------
    'Dazu wird für jedes Bild eine User Material Selection benötigt
    Private Auswahl_Material() As Torvolio.CaltaRa.Materials.UserMaterialSelector       '* Auswahlfelder für die Materialauswahl:
    ''' <summary>
    ''' Like Auswahl_Material, this array has no bounds yet; it must be sized with ReDim or assigned
    ''' before any index is used, or the access throws NullReferenceException.
    ''' </summary>
    Private Auswahl_Material_unsichtbar() As Torvolio.CaltaRa.Materials.UserMaterialSelector       '* Um denn Aufbau des Materials festzulegen, da die Anzahl der Material in den verschiedenen Vorlagen verschieden ist.
    Private Auswahl_unbenutztes_Material As Torvolio.CaltaRa.Materials.UserMaterialSelector   '* Unbenutztes Material, um ggf.nicht benötigte Auswahlfelder zu verstecken.
    ''' <summary>
    ''' Array counterpart of the Dicke_Material controls, so thicknesses can be read or set in a
    ''' loop by slot index instead of by ten separate names; it is Nothing until sized or assigned.
    ''' </summary>
    Private Auswahl_Materialdicke() As NumericUpDown                                '* Auswahlfelder für die Materialdicke:

    '------------------------------------------------------------------------------------------------------
    ' --- Datenfelder für die einzelnen Materialien ---
    '------------------------------------------------------------------------------------------------------
    Private Material_Mauerwerk_1 As String
    ''' <summary>
    ''' Each material kind has its own String field rather than a shared array, including separate
    ''' entries for an air space and for material that is left out of account; every one is Nothing
    ''' until assigned.
    ''' </summary>
    Private Material_Mauerwerk_2 As String
    Private Material_Mauerwerk_3 As String
    Private Material_Stahlbeton As String
    Private Material_unbewehrter_Beton As String
    Private Material_Estrich As String
    Private Material_Putz As String
    Private Material_Daemmung As String
    Private Material_Holz As String
    Private Material_Gipskarton As String
    Private Material_Holzwerkstoffplatte As String
    Private Material_Erdreich As String
    Private Material_Fenster As String
    Private Material_Fensterbank As String
    Private Material_unberuecksichtigt As String
    Private Material_Luftraum As String
    Private Material_Mauerwerk_YTONG_WD As String
    Private Material_Mauerwerk_YTONG_WM As String
    Private Material_Decke_YTONG As String
    Private Material_Dach_YTONG As String
    Private Material_Mauerwerk_SILKA As String
    Private Material_Mauerwerk_SILKA_Kimmstein As String
    Private Material_Mauerwerk_Multipor_WI As String
    Private Material_Mauerwerk_Multipor_WA As String
    Private Material_Mauerwerk_Multipor_DAA As String
    Private Material_Mauerwerk_YTONG_Flachsturz As String


    '------------------------------------------------------------------------------------------------------
    ' --- Vorlagen --- Aussenkante
    '------------------------------------------------------------------------------------------------------

    Private RB_Aussen_1_Farbe As System.Drawing.Color
    ''' <summary>
    ''' Each template group stores six values side by side: display colour, caption text, and the
    ''' Psi and f values, each split into a _Temp and an _Rs variant. Code that switches between
    ''' groups has to pick the field set by its number in the name, because there is no array or
    ''' structure to index.
    ''' </summary>
    Private RB_Aussen_1_Text As String
    Private RB_Aussen_1_Psi_Temp As Double
    Private RB_Aussen_1_Psi_Rs As Double
    Private RB_Aussen_1_f_Temp As Double
    Private RB_Aussen_1_f_Rs As Double

    Private RB_Aussen_2_Farbe As System.Drawing.Color
    Private RB_Aussen_2_Text As String
    Private RB_Aussen_2_Psi_Temp As Double
    Private RB_Aussen_2_Psi_Rs As Double
    Private RB_Aussen_2_f_Temp As Double
    Private RB_Aussen_2_f_Rs As Double

    '------------------------------------------------------------------------------------------------------
    ' --- Vorlagen --- beheizt
    '------------------------------------------------------------------------------------------------------
    ' Innen

    Private RB_Innen_1_Farbe As System.Drawing.Color
    ''' <summary>
    ''' The Innen block repeats the same six-field layout as the Aussen block, with three numbered
    ''' groups instead of two.
    ''' </summary>
    Private RB_Innen_1_Text As String
    Private RB_Innen_1_Psi_Temp As Double
    Private RB_Innen_1_Psi_Rs As Double
    Private RB_Innen_1_f_Temp As Double
    Private RB_Innen_1_f_Rs As Double

    Private RB_Innen_2_Farbe As System.Drawing.Color
    Private RB_Innen_2_Text As String
    Private RB_Innen_2_Psi_Temp As Double
    Private RB_Innen_2_Psi_Rs As Double
    Private RB_Innen_2_f_Temp As Double
    Private RB_Innen_2_f_Rs As Double

    Private RB_Innen_3_Farbe As System.Drawing.Color
    Private RB_Innen_3_Text As String
    Private RB_Innen_3_Psi_Temp As Double
    Private RB_Innen_3_Psi_Rs As Double
    Private RB_Innen_3_f_Temp As Double
    Private RB_Innen_3_f_Rs As Double


    ' Erdreich

    Private RB_Erdreich_1_Farbe As System.Drawing.Color
    ''' <summary>
    ''' The Erdreich groups use the identical six-field layout, so a value for Erdreich group 2
    ''' lives only in the RB_Erdreich_2 fields and has no indexable counterpart.
    ''' </summary>
    Private RB_Erdreich_1_Text As String
    Private RB_Erdreich_1_Psi_Temp As Double
    Private RB_Erdreich_1_Psi_Rs As Double
    Private RB_Erdreich_1_f_Temp As Double
    Private RB_Erdreich_1_f_Rs As Double

    Private RB_Erdreich_2_Farbe As System.Drawing.Color
    Private RB_Erdreich_2_Text As String
    Private RB_Erdreich_2_Psi_Temp As Double
    Private RB_Erdreich_2_Psi_Rs As Double
    Private RB_Erdreich_2_f_Temp As Double
    Private RB_Erdreich_2_f_Rs As Double

    Private RB_Erdreich_3_Farbe As System.Drawing.Color
    Private RB_Erdreich_3_Text As String
    Private RB_Erdreich_3_Psi_Temp As Double
    Private RB_Erdreich_3_Psi_Rs As Double
    Private RB_Erdreich_3_f_Temp As Double
    Private RB_Erdreich_3_f_Rs As Double

    ' unbeheizt

    Private RB_Unbeheizt_1_Farbe As System.Drawing.Color
    ''' <summary>
    ''' The Unbeheizt block completes the eleven groups: 2 Aussen, 3 Innen, 3 Erdreich and 3
    ''' Unbeheizt, with six fields each, for 66 fields in total.
    ''' </summary>
    Private RB_Unbeheizt_1_Text As String
    Private RB_Unbeheizt_1_Psi_Temp As Double
    Private RB_Unbeheizt_1_Psi_Rs As Double
    Private RB_Unbeheizt_1_f_Temp As Double
    Private RB_Unbeheizt_1_f_Rs As Double

    Private RB_Unbeheizt_2_Farbe As System.Drawing.Color
    Private RB_Unbeheizt_2_Text As String
    Private RB_Unbeheizt_2_Psi_Temp As Double
    Private RB_Unbeheizt_2_Psi_Rs As Double
    Private RB_Unbeheizt_2_f_Temp As Double
    Private RB_Unbeheizt_2_f_Rs As Double

    Private RB_Unbeheizt_3_Farbe As System.Drawing.Color
    Private RB_Unbeheizt_3_Text As String
    Private RB_Unbeheizt_3_Psi_Temp As Double
    Private RB_Unbeheizt_3_Psi_Rs As Double
    Private RB_Unbeheizt_3_f_Temp As Double
    Private RB_Unbeheizt_3_f_Rs As Double


    '------------------------------------------------------------------------------------------------------
    ' --- Richtungsparameter für die Vorlage ---
    '------------------------------------------------------------------------------------------------------

    Private X() As Double
    ''' <summary>
    ''' X, Y, Breite and Hoehe are parallel arrays, so index i addresses the same element in all
    ''' four; when they are indexed together, they need matching lengths, or the shorter one throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Y() As Double
    Private Breite() As Double
    Private Hoehe() As Double
    ''' <summary>
    ''' Bildbreite is a single scalar, not an array, so it applies to the whole template rather than
    ''' to one element.
    ''' </summary>
    Private Bildbreite As Double

    ''' <summary>
    ''' Vector2 points kept as an array that is Nothing until allocated; code reading it must size
    ''' it first.
    ''' </summary>
    Private Punkt() As Vector2

    '------------------------------------------------------------------------------------------------------
    ' --- Bauteilabmessungen ---
    '------------------------------------------------------------------------------------------------------

    Private Wirkungslaenge() As Double

End Class
