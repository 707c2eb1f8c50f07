Imports System.Drawing.Drawing2D

Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Value type: reading an element from an array or list yields a copy, so field changes must be
    ''' written back.
    ''' </summary>
    Public Structure VarSchichtaufbau
        Dim Material As String      'Name des verwendeten Materials
        Dim Dichte As Single        '[kg/m³]
        Dim Lambda As Single        'Wärmeleitfähigkeit [W/(mK)]
        Dim CWirk As Single         'Wärmekapazität [Wh/(kg K)]
        Dim Dicke As Single         '[m]
        Dim Muster As Single            'Prozentsatz des Materials
        Dim MueMin As Single        'Minimale Wasserdampfdiffusionswiderstandszahl
        Dim MueMax As Single        'Maximale Wasserdampfdiffusionswiderstandszahl
        Dim FillColor As Color      'Flächenfüllfarbe
        Dim BackColor As Color      'Flächenfüllfarbe oder Hintergrundfarbe
        ''' <summary>
        ''' Unset fields default to zero, which is HatchStyle.Horizontal.
        ''' </summary>
        Dim HatchStyle As HatchStyle 'Schraffur
    End Structure

End Class
