''' <summary>
''' Draws into the Grafik_Temp image in two independent ways. Grafik_Aktualisieren runs from the
''' constructor, on every resize and through Aktualisieren. It renders a fixed 1000 by 1000 pixel
''' chart that compares the actual primary energy and transmission values with their allowed values,
''' using the numbers the properties keep in Steuerelement. The second way is Start, then any
''' Add_Rechteck or Add_Polygon calls, then Ende; it builds a separate picture in objBitmap through
''' Gr_Temp and shows it. Both ways swap the shown image and free the old one unless it is
''' objBitmap, and Picture saves whichever image is shown.
''' </summary>
Public Class Detail_Vorschau

#Region "Deklarationen"

    ''' <summary>
    ''' Backing store for all public properties; Art picks which extra KfW band labels the chart
    ''' shows, and the four values feed the two bars and the scale numbers.
    ''' </summary>
    Structure VarSE
        Public DatenPfad As String
        Public Bildname As String
        Public Wert_PE_vorh As Single
        Public Wert_PE_zul As Single
        Public Wert_HT_vorh As Single
        Public Wert_HT_zul As Single
        Public Art As Integer
    End Structure

    ''' <summary>
    ''' Anchor of the text relative to the x, y given to DrawRotatedString; Upper and Left keep the
    ''' StringFormat defaults.
    ''' </summary>
    Public Enum XYPosition
        UpperLeft
        UpperMiddle
        UpperRight
        CenterLeft
        CenterMiddle
        CenterRight
        LowerLeft
        LowerMiddle
        LowerRight
    End Enum

    Private Steuerelement As VarSE

    ''' <summary>
    ''' objBitmap and Gr_Temp belong to the Start to Ende drawing; Gr_Temp stays open after Ende and
    ''' is only disposed by the next Start.
    ''' </summary>
    Private objBitmap As Bitmap
    Private Gr_Temp As Graphics
    'Fonts
    Dim Font1 As New Font("Arial", 10, FontStyle.Regular)
    Dim Font2 As New Font("Arial", 25, FontStyle.Regular)
    Dim Font3 As New Font("Arial", 12, FontStyle.Regular)
    Dim Font4 As New Font("Arial", 10, FontStyle.Regular)
    'Farben
    Dim Farbe1 As New SolidBrush(Color.Black)
    Dim Farbe2 As New SolidBrush(Color.WhiteSmoke)
    Dim Farbe3 As New SolidBrush(Color.LightGray)
    Dim Farbe4 As New SolidBrush(Color.Gray)
    Dim Farbe5 As New SolidBrush(Color.FromArgb(220, Color.Yellow))
    Dim Farbe6 As New SolidBrush(Color.FromArgb(220, Color.Magenta))

    ''' <summary>
    ''' These class-level fonts, brushes and pens serve Add_Rechteck and Add_Polygon, Stift1
    ''' outlining rectangles and Stift3 polygons.
    ''' </summary>
    Dim Stift1 As New Pen(Color.Black, 1)
    Dim Stift2 As New Pen(Color.Gray, 2)
    Dim Stift3 As New Pen(Color.Black, 3)


#End Region

#Region "Property"

    Public Property Bildname() As String
        Get
            Return Steuerelement.Bildname
        End Get
        Set(ByVal Value As String)
            Steuerelement.Bildname = Value
        End Set
    End Property

    Public Property DatenPfad() As String
        Get
            Return Steuerelement.DatenPfad
        End Get
        Set(ByVal Value As String)
            Steuerelement.DatenPfad = Value
        End Set
    End Property

    Public Property Wert_PE_vorh() As Single
        Get
            Return Steuerelement.Wert_PE_vorh
        End Get
        Set(ByVal Value As Single)
            Steuerelement.Wert_PE_vorh = Value
        End Set
    End Property

    Public Property Wert_PE_zul() As Single
        Get
            Return Steuerelement.Wert_PE_zul
        End Get
        Set(ByVal Value As Single)
            Steuerelement.Wert_PE_zul = Value
        End Set
    End Property

    Public Property Wert_HT_vorh() As Single
        Get
            Return Steuerelement.Wert_HT_vorh
        End Get
        Set(ByVal Value As Single)
            Steuerelement.Wert_HT_vorh = Value
        End Set
    End Property

    Public Property Wert_HT_zul() As Single
        Get
            Return Steuerelement.Wert_HT_zul
        End Get
        Set(ByVal Value As Single)
            Steuerelement.Wert_HT_zul = Value
        End Set
    End Property

    Public Property Art() As Integer
        Get
            Return Steuerelement.Art
        End Get
        Set(ByVal Value As Integer)
            Steuerelement.Art = Value
        End Set
    End Property


#End Region

#Region "Methoden"

    ''' <summary>
    ''' UserPaint with double buffering and ResizeRedraw avoids flicker; the first chart is drawn
    ''' with all values at zero, so only bands and labels appear.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungscode nach dem InitializeComponent()-Aufruf hinzu.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        'Standardwertübernahme
        Clear()

        Grafik_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Resets only DatenPfad, to the application folder; the stored values and Bildname are left as
    ''' they are.
    ''' </summary>
    Public Sub Clear()
        Steuerelement.DatenPfad = My.Application.Info.DirectoryPath
    End Sub

    Public Sub Aktualisieren()
        Grafik_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Redraws the chart on every resize, which replaces any picture shown by Ende.
    ''' </summary>
    Private Sub Bild_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Grafik_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Writes DatenPfad\temp\Bildname.Png. An empty Bildname shows a prompt and saves nothing. Any
    ''' exception while saving shows its message.
    ''' </summary>
    Public Sub Picture()

        Try
            If Steuerelement.Bildname = "" Then
                MsgBox("Bitte einen Dateinamen definieren.")
                Exit Sub
            End If
            ' The temp subfolder is not created here, so a missing folder makes Save throw into
            ' the message box.
            Grafik_Temp.Image.Save(Steuerelement.DatenPfad & "\temp\" & Steuerelement.Bildname & ".Png", System.Drawing.Imaging.ImageFormat.Png)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same as Picture, but appends an underscore and Zusatz: Bildname "A" with Zusatz 3 gives
    ''' A_3.Png, and the number is turned into text with the current culture's format.
    ''' </summary>
    Public Sub Picture(ByVal Zusatz As Single)

        Try
            If Steuerelement.Bildname = "" Then
                MsgBox("Bitte einen Dateinamen definieren.")
                Exit Sub
            End If
            Grafik_Temp.Image.Save(Steuerelement.DatenPfad & "\temp\" & Steuerelement.Bildname & "_" & Zusatz & ".Png", System.Drawing.Imaging.ImageFormat.Png)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Begins a drawing at 100 pixels per unit: Width 5, Height 3, X_Versatz 1, Y_Versatz 2 give a
    ''' 500 by 300 bitmap with the origin at pixel (100, 200). Must come before Add_Rechteck,
    ''' Add_Polygon and Ende, which use Gr_Temp and objBitmap.
    ''' </summary>
    Public Sub Start(ByVal Width As Single, ByVal Height As Single, ByVal X_Versatz As Single, ByVal Y_Versatz As Single)

        Width *= 100
        Height *= 100
        X_Versatz *= 100
        Y_Versatz *= 100

        If Gr_Temp IsNot Nothing Then Gr_Temp.Dispose()
        ' The old bitmap is kept while it is the one on screen; Ende or Grafik_Aktualisieren frees
        ' it once they replace it.
        If objBitmap IsNot Nothing AndAlso objBitmap IsNot Grafik_Temp.Image Then objBitmap.Dispose()
        objBitmap = New Bitmap(CInt(Width), CInt(Height), System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gr_Temp = Graphics.FromImage(objBitmap)
        Gr_Temp.Clear(Color.White)
        Gr_Temp.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
        Gr_Temp.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Gr_Temp.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

        ' Koordinatenursprung verschieben
        Gr_Temp.TranslateTransform(X_Versatz, Y_Versatz)
        ' X-Achse
        Gr_Temp.DrawLine(Stift1, -X_Versatz, 0, Width - X_Versatz, 0)
        ' Y-Achse
        Gr_Temp.DrawLine(Stift1, 0, -Y_Versatz, 0, Height - Y_Versatz)

    End Sub

    ''' <summary>
    ''' X and Y give the lower-left corner in units with Y pointing up: X 1, Y 0.5, W 2, H 1 become
    ''' the pixel rectangle 100, -150, 200, 100, whose bottom edge lies 50 pixels above the X axis.
    ''' Non-empty Text is centred in the rectangle.
    ''' </summary>
    Public Sub Add_Rechteck(ByVal Farbe As SolidBrush, ByVal X As Single, ByVal Y As Single, ByVal W As Single, ByVal H As Single, ByVal Text As String)

        Dim Faktor As Single = 100
        X *= Faktor
        ' Screen Y grows downward, so Y is negated and the height subtracted to reach the top
        ' edge; H is still in units here, hence the extra Faktor.
        Y = (Y * -Faktor) - (H * Faktor)
        W *= Faktor
        H *= Faktor
        Gr_Temp.FillRectangle(Farbe, X, Y, W, H)
        Gr_Temp.DrawRectangle(Stift1, X, Y, W, H)

        If Text <> "" Then DrawRotatedString(Text, Gr_Temp, Font1, Brushes.Black, (X + (W / 2)), (Y + (H / 2)), 0, XYPosition.CenterMiddle)

    End Sub

    ''' <summary>
    ''' Points are pixel offsets from the origin set in Start, drawn without the scaling or Y flip
    ''' that Add_Rechteck applies.
    ''' </summary>
    Public Sub Add_Polygon(ByVal Farbe As SolidBrush, ByVal Points As Point(), ByVal Text As String)

        Gr_Temp.FillPolygon(Farbe, Points)
        Gr_Temp.DrawPolygon(Stift3, Points)

    End Sub


    ''' <summary>
    ''' Puts objBitmap on screen and frees the previously shown image unless it is that same bitmap,
    ''' so repeated Ende calls keep it alive.
    ''' </summary>
    Public Sub Ende()
        Dim Altbild As Image = Grafik_Temp.Image
        Grafik_Temp.Image = objBitmap
        If Altbild IsNot Nothing AndAlso Altbild IsNot objBitmap Then Altbild.Dispose()

    End Sub

    ''' <summary>
    ''' Builds the chart in a fresh bitmap: bands of 120 pixels mark 15 percent steps, the 100 %
    ''' line lies at y 260 on the left scale and y 380 on the right, and both bars rise from y 900.
    ''' An exception before the image swap leaves the previous image shown.
    ''' </summary>
    Public Sub Grafik_Aktualisieren()

        Try
            ' These locals shadow the class fields of the same names, so the chart uses a 15 point
            ' Font1 and a 2 pixel Stift1.
            Dim Font1 As New Font("Arial", 15, FontStyle.Regular)
            Dim Font2 As New Font("Arial", 25, FontStyle.Regular)
            Dim Font3 As New Font("Arial", 12, FontStyle.Regular)
            Dim Font4 As New Font("Arial", 10, FontStyle.Regular)
            'Farben
            Dim Farbe1 As New SolidBrush(Color.Black)
            Dim Farbe2 As New SolidBrush(Color.WhiteSmoke)
            Dim Farbe3 As New SolidBrush(Color.LightGray)
            Dim Farbe4 As New SolidBrush(Color.Gray)
            Dim Farbe5 As New SolidBrush(Color.FromArgb(220, Color.Yellow))
            Dim Farbe6 As New SolidBrush(Color.FromArgb(220, Color.Magenta))
            Dim Stift1 As New Pen(Color.Black, 2)
            Dim Stift2 As New Pen(Color.Gray, 2)
            Dim Stift3 As New Pen(Color.Black, 3)

            ' PE Ansicht
            Dim objBitmap2 As New Bitmap(1000, 1000, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Dim Gr_Temp2 As Graphics = Graphics.FromImage(objBitmap2)
            Gr_Temp2.Clear(Color.White)
            Gr_Temp2.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
            Gr_Temp2.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
            Gr_Temp2.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

            ' Alternating bands from the bottom: 740 to 900 spans 160 pixels, each band up to 140
            ' spans 120, and 100 to 140 spans 40.
            Gr_Temp2.FillRectangle(Farbe2, 100, 740, 800, 160)
            Gr_Temp2.FillRectangle(Farbe3, 100, 620, 800, 120)
            Gr_Temp2.FillRectangle(Farbe2, 100, 500, 800, 120)
            Gr_Temp2.FillRectangle(Farbe3, 100, 380, 800, 120)
            Gr_Temp2.FillRectangle(Farbe2, 100, 260, 800, 120)
            Gr_Temp2.FillRectangle(Farbe3, 100, 140, 800, 120)
            Gr_Temp2.FillRectangle(Farbe2, 100, 100, 800, 40)

            Gr_Temp2.DrawLine(Stift2, 95, 140, 905, 140)
            Gr_Temp2.DrawLine(Stift2, 95, 260, 905, 260)
            Gr_Temp2.DrawLine(Stift2, 95, 380, 905, 380)
            Gr_Temp2.DrawLine(Stift2, 95, 500, 905, 500)
            Gr_Temp2.DrawLine(Stift2, 95, 620, 905, 620)
            Gr_Temp2.DrawLine(Stift2, 95, 740, 905, 740)

            DrawRotatedString("KfW 55", Gr_Temp2, Font1, Brushes.Black, 500, 635, 0, XYPosition.CenterMiddle)
            DrawRotatedString("KfW 70", Gr_Temp2, Font1, Brushes.Black, 500, 515, 0, XYPosition.CenterMiddle)
            ' Art 0 adds the KfW 40 label and Art 1 the KfW 85, 100 and 115 labels; any other
            ' value shows only KfW 55 and 70.
            Select Case Art
                Case 0
                    DrawRotatedString("KfW 40", Gr_Temp2, Font1, Brushes.Black, 500, 755, 0, XYPosition.CenterMiddle)
                Case 1
                    DrawRotatedString("KfW 85", Gr_Temp2, Font1, Brushes.Black, 500, 395, 0, XYPosition.CenterMiddle)
                    DrawRotatedString("KfW 100", Gr_Temp2, Font1, Brushes.Black, 500, 275, 0, XYPosition.CenterMiddle)
                    DrawRotatedString("KfW 115", Gr_Temp2, Font1, Brushes.Black, 500, 155, 0, XYPosition.CenterMiddle)
            End Select
            DrawRotatedString("Förderprogramm KfW Effizienzhaus", Gr_Temp2, Font2, Brushes.Black, 500, 50, 0, XYPosition.CenterMiddle)
            ' Angle 270 turns the side titles to read bottom to top in the 100 pixel margins.
            DrawRotatedString("Primärenergiebedarf", Gr_Temp2, Font2, Brushes.Black, 25, 500, 270, XYPosition.CenterMiddle)
            DrawRotatedString("Transmissionswärmeverlust", Gr_Temp2, Font2, Brushes.Black, 975, 500, 270, XYPosition.CenterMiddle)
            DrawRotatedString("Primärenergiebedarf", Gr_Temp2, Font3, Brushes.Black, 300, 925, 0, XYPosition.CenterMiddle)
            DrawRotatedString("Transmissionswärmeverlust", Gr_Temp2, Font3, Brushes.Black, 700, 925, 0, XYPosition.CenterMiddle)
            DrawRotatedString("40 %", Gr_Temp2, Font3, Brushes.Black, 90, 740, 0, XYPosition.CenterRight)
            DrawRotatedString("55 %", Gr_Temp2, Font3, Brushes.Black, 90, 620, 0, XYPosition.CenterRight)
            DrawRotatedString("70 %", Gr_Temp2, Font3, Brushes.Black, 90, 500, 0, XYPosition.CenterRight)
            DrawRotatedString("85 %", Gr_Temp2, Font3, Brushes.Black, 90, 380, 0, XYPosition.CenterRight)
            DrawRotatedString("100 %", Gr_Temp2, Font3, Brushes.Black, 90, 260, 0, XYPosition.CenterRight)
            DrawRotatedString("115 %", Gr_Temp2, Font3, Brushes.Black, 90, 140, 0, XYPosition.CenterRight)
            ' Each left line gets Wert_PE_zul times its percentage, right-aligned just above the
            ' line: a Wert_PE_zul of 120 gives 48 at the 40 % line and 138 at the 115 % line.
            If Steuerelement.Wert_PE_zul > 0 Then
                DrawRotatedString(FormatNumber(Steuerelement.Wert_PE_zul * 0.4, 2), Gr_Temp2, Font4, Brushes.Black, 150, 740, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_PE_zul * 0.55, 2), Gr_Temp2, Font4, Brushes.Black, 150, 620, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_PE_zul * 0.7, 2), Gr_Temp2, Font4, Brushes.Black, 150, 500, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_PE_zul * 0.85, 2), Gr_Temp2, Font4, Brushes.Black, 150, 380, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_PE_zul * 1, 2), Gr_Temp2, Font4, Brushes.Black, 150, 260, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_PE_zul * 1.15, 2), Gr_Temp2, Font4, Brushes.Black, 150, 140, 0, XYPosition.LowerRight)
            End If

            ' HT Ansicht
            DrawRotatedString("55 %", Gr_Temp2, Font3, Brushes.Black, 950, 740, 0, XYPosition.CenterRight)
            DrawRotatedString("70 %", Gr_Temp2, Font3, Brushes.Black, 950, 620, 0, XYPosition.CenterRight)
            DrawRotatedString("85 %", Gr_Temp2, Font3, Brushes.Black, 950, 500, 0, XYPosition.CenterRight)
            DrawRotatedString("100 %", Gr_Temp2, Font3, Brushes.Black, 950, 380, 0, XYPosition.CenterRight)
            DrawRotatedString("115 %", Gr_Temp2, Font3, Brushes.Black, 950, 260, 0, XYPosition.CenterRight)
            DrawRotatedString("130 %", Gr_Temp2, Font3, Brushes.Black, 950, 140, 0, XYPosition.CenterRight)
            ' The right scale runs one band higher than the left, from 55 % at y 740 to 130 % at y
            ' 140, and its values get three decimals.
            If Steuerelement.Wert_HT_zul > 0 Then
                DrawRotatedString(FormatNumber(Steuerelement.Wert_HT_zul * 0.55, 3), Gr_Temp2, Font4, Brushes.Black, 890, 740, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_HT_zul * 0.7, 3), Gr_Temp2, Font4, Brushes.Black, 890, 620, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_HT_zul * 0.85, 3), Gr_Temp2, Font4, Brushes.Black, 890, 500, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_HT_zul * 1.0, 3), Gr_Temp2, Font4, Brushes.Black, 890, 380, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_HT_zul * 1.15, 3), Gr_Temp2, Font4, Brushes.Black, 890, 260, 0, XYPosition.LowerRight)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_HT_zul * 1.3, 3), Gr_Temp2, Font4, Brushes.Black, 890, 140, 0, XYPosition.LowerRight)
            End If

            ' Ergebnis PrimärENergieBedarf
            If Steuerelement.Wert_PE_zul > 0 Then
                ' Ergebnis_x is the actual value as a percentage of the allowed one; the guard
                ' above keeps a zero divisor out.
                Dim Ergebnis_x As Single = Steuerelement.Wert_PE_vorh / Steuerelement.Wert_PE_zul * 100
                ' Maps the percentage onto the left scale at 8 pixels per percent: 100 % gives y
                ' 260, and 70 % gives 260 + 240 = 500, the KfW 70 line. Nothing limits the result,
                ' so 150 % gives -140, above the frame.
                Dim Eb_PE As Single = 260 + ((100 - Ergebnis_x) * 8)
                Dim Balken_PE As Single = 900 - Eb_PE
                Gr_Temp2.FillRectangle(Farbe5, 200, Eb_PE, 200, Balken_PE)
                Gr_Temp2.DrawRectangle(Stift3, 200, Eb_PE, 200, Balken_PE)
                ' Value and percentage are printed just below the bar top, 12 and 30 pixels down.
                DrawRotatedString(FormatNumber(Steuerelement.Wert_PE_vorh, 2) & " kWh/a", Gr_Temp2, Font3, Brushes.Black, 300, Eb_PE + 12, 0, XYPosition.CenterMiddle)
                DrawRotatedString(FormatNumber(Ergebnis_x, 2) & " %", Gr_Temp2, Font3, Brushes.Black, 300, Eb_PE + 30, 0, XYPosition.CenterMiddle)

            End If
            ' Ergebnis Transmissionswärmeverlust
            If Steuerelement.Wert_HT_zul > 0 Then
                Dim Ergebnis_x As Single = Steuerelement.Wert_HT_vorh / Steuerelement.Wert_HT_zul * 100
                ' Same mapping on the right scale, whose 100 % line is at y 380: 55 % gives 380 +
                ' 360 = 740.
                Dim Eb_HT As Single = 380 + ((100 - Ergebnis_x) * 8)
                Dim Balken_HT As Single = 900 - Eb_HT
                Gr_Temp2.FillRectangle(Farbe6, 600, Eb_HT, 200, Balken_HT)
                Gr_Temp2.DrawRectangle(Stift3, 600, Eb_HT, 200, Balken_HT)
                DrawRotatedString(FormatNumber(Steuerelement.Wert_HT_vorh, 3) & " W/(m²K)", Gr_Temp2, Font3, Brushes.Black, 700, Eb_HT + 12, 0, XYPosition.CenterMiddle)
                DrawRotatedString(FormatNumber(Ergebnis_x, 2) & " %", Gr_Temp2, Font3, Brushes.Black, 700, Eb_HT + 30, 0, XYPosition.CenterMiddle)

            End If

            ' Frame lines are drawn last so they lie over the bars.
            Gr_Temp2.DrawLine(Stift1, 100, 100, 100, 900)
            Gr_Temp2.DrawLine(Stift1, 900, 100, 900, 900)
            Gr_Temp2.DrawLine(Stift2, 100, 100, 900, 100)
            Gr_Temp2.DrawLine(Stift1, 95, 900, 905, 900)

            Dim Altbild As Image = Grafik_Temp.Image
            Grafik_Temp.Image = objBitmap2
            ' objBitmap is never freed here because Gr_Temp may still draw into it.
            If Altbild IsNot Nothing AndAlso Altbild IsNot objBitmap Then Altbild.Dispose()
            Gr_Temp2.Dispose()
            Font1.Dispose()
            Font2.Dispose()
            Font3.Dispose()
            Font4.Dispose()
            Farbe1.Dispose()
            Farbe2.Dispose()
            Farbe3.Dispose()
            Farbe4.Dispose()
            Farbe5.Dispose()
            Farbe6.Dispose()
            Stift1.Dispose()
            Stift2.Dispose()
            Stift3.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Draws s with its anchor at x, y in the current coordinates, rotated by angle degrees about
    ''' that point. Only the offset of the current transform is carried over, so a translation set
    ''' by Start is kept while any rotation or scaling is not; the saved matrix is restored
    ''' afterwards.
    ''' </summary>
    Private Sub DrawRotatedString(ByVal s As String, ByVal gr As Graphics, ByVal fnt As Font, ByVal br As Brush, ByVal x As Single, ByVal y As Single, ByVal angle As Single, ByVal pos As XYPosition)

        ' Hole einen leeren StringFormat 
        ' und ein Transform-Matrix für die Soll-Position.
        Dim sf As StringFormat = StringFormat.GenericTypographic
        Dim mat As System.Drawing.Drawing2D.Matrix = gr.Transform

        ' Vertikale Ausrichtung
        Select Case pos
            Case XYPosition.UpperLeft, XYPosition.UpperMiddle, XYPosition.UpperRight
            Case XYPosition.CenterLeft, XYPosition.CenterMiddle, XYPosition.CenterRight
                sf.LineAlignment = StringAlignment.Center
            Case XYPosition.LowerLeft, XYPosition.LowerMiddle, XYPosition.LowerRight
                ' Far puts the text's bottom on y, so LowerRight values sit just above their band
                ' line.
                sf.LineAlignment = StringAlignment.Far
        End Select

        ' Horizontale Ausrichtung
        Select Case pos
            Case XYPosition.UpperLeft, XYPosition.CenterLeft, XYPosition.LowerLeft
            Case XYPosition.UpperRight, XYPosition.CenterRight, XYPosition.LowerRight
                ' CenterRight at (90, 740) puts the text's right end at x 90, centred on the 740
                ' line.
                sf.Alignment = StringAlignment.Far
            Case XYPosition.UpperMiddle, XYPosition.CenterMiddle, XYPosition.LowerMiddle
                sf.Alignment = StringAlignment.Center
        End Select

        ' Setze den Zeichen-Ursprung und drehe die Matrix.
        gr.ResetTransform()
        gr.TranslateTransform(x + mat.OffsetX, y + mat.OffsetY)
        gr.RotateTransform(angle)

        ' Zeichne den Text mit dem einfachen StringFormat.
        gr.DrawString(s, fnt, br, 0, 0, sf)

        ' Stelle die ursprüngliche Pinsel-Matrix wieder her.
        gr.Transform = mat

        ' Aufräumen.
        sf.Dispose()
    End Sub


#End Region

End Class
