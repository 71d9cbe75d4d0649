''' <summary>
''' Extends Panel to draw a background image in one of three styles and to switch between
''' panel-style and flow-style child layout. OnPaintBackground picks the style from
''' BACKGROUNDIMAGE_STYLE and uses LogoResize_RETURNVALUESONLY to work out the scaled size.
''' LayoutEngine hands back a borrowed engine chosen by MODO. When FLOW_ALIGN is CENTER, the
''' SizeChanged and Layout handlers set the left padding so that the first row of children sits
''' centred.
''' </summary>
Public Class PELLAREL_FlowPanel
    Inherits Panel

    Public BACKGROUNDIMAGE_STYLE As String = "NORMAL" 'NORMAL,TILE,STRETCH,SCALE
    Public MODO As String = "NORMAL" 'NORMAL , FLOW
    Public FLOW_ALIGN As String = "NORMAL" 'NORMAL , CENTER
    Private LAYOUT_NORMAL As System.Windows.Forms.Layout.LayoutEngine = (New Panel).LayoutEngine
    Private LAYOUT_FLOW As System.Windows.Forms.Layout.LayoutEngine = (New Global.System.Windows.Forms.FlowLayoutPanel).LayoutEngine
    Public Sub New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            ' NORMAL is acted on only here, before the check below rewrites the field to SCALE. So
            ' the Inicio call runs on the first paint after the field is set to NORMAL, and later
            ' paints draw in SCALE style.
            If BACKGROUNDIMAGE_STYLE = "NORMAL" Then Inicio.Actualizar_BackgroundImageLayout_VisorListasPublico()
            If Not (BACKGROUNDIMAGE_STYLE = "TILE" Or BACKGROUNDIMAGE_STYLE = "STRETCH" Or BACKGROUNDIMAGE_STYLE = "SCALE") Then
                BACKGROUNDIMAGE_STYLE = "SCALE"
            End If
            ' The colour is rebuilt from R, G and B only, so the panel is cleared to an opaque
            ' colour even if BackColor has alpha.
            e.Graphics.Clear(Color.FromArgb(Me.BackColor.R, Me.BackColor.G, Me.BackColor.B))
            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.Low
            e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
            e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighSpeed
            If BACKGROUNDIMAGE_STYLE = "TILE" Then
                ' An image wider or taller than 500 is replaced by the one Inicio returns for it,
                ' and that replacement is kept in BackgroundImage for later paints.
                If Me.BackgroundImage.Width > 500 Or Me.BackgroundImage.Height > 500 Then Me.BackgroundImage = Inicio.LogoResize_FIXED_PARA_TILE(Me.BackgroundImage, 500)
                Me.BackgroundImageLayout = ImageLayout.Tile
                MyBase.OnPaintBackground(e)
            End If
            If BACKGROUNDIMAGE_STYLE = "STRETCH" Then
                ' Whether to draw depends on the panel's own BackgroundImage, but the image drawn
                ' is Inicio's current one, stretched to the client area.
                If Me.BackgroundImage IsNot Nothing Then e.Graphics.DrawImage(Inicio.VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            End If
            If BACKGROUNDIMAGE_STYLE = "SCALE" Then
                If Me.BackgroundImage IsNot Nothing Then
                    Dim Tamaño_Escalado As Size = LogoResize_RETURNVALUESONLY(Inicio.VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL, Me.ClientRectangle.Height, Me.ClientRectangle.Width, 0)
                    Dim Posicion As New Point
                    ' This centres the image. With a 400x300 client and an 800x400 image, the size
                    ' is 400x200, so the image is drawn at (0, 50).
                    Posicion.X = (Me.ClientRectangle.Width - Tamaño_Escalado.Width) / 2
                    Posicion.Y = (Me.ClientRectangle.Height - Tamaño_Escalado.Height) / 2
                    e.Graphics.DrawImage(Inicio.VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL, Posicion.X, Posicion.Y, Tamaño_Escalado.Width, Tamaño_Escalado.Height)
                End If
            End If
        Catch ex As Exception
            ' Any failure while painting, such as a null BackgroundImage in TILE, falls back to
            ' the base background painting.
            MyBase.OnPaintBackground(e)
        End Try

    End Sub

    Function LogoResize_RETURNVALUESONLY(ByVal Imagen_Original As Drawing.Image, ByVal Alto As Integer, ByVal Ancho As Integer, ByVal EspaciadoMargenDerecho As Integer) As System.Drawing.Size
        ' Reajustar Ancho y Alto
        Dim Nuevo_Ancho As Integer
        Dim Nuevo_Alto As Integer
        ' The image is first fitted to the given height. If that makes it too wide, it is fitted
        ' to the width instead, keeping the aspect ratio. Example: an 800x400 image with Alto 300
        ' and Ancho 500 gives a width of 600, which is too wide, so the result is 500x250.
        Nuevo_Alto = Alto
        Nuevo_Ancho = Nuevo_Alto / Imagen_Original.Height * Imagen_Original.Width
        If Nuevo_Ancho > Ancho Then
            Nuevo_Ancho = Ancho
            Nuevo_Alto = Nuevo_Ancho / Imagen_Original.Width * Imagen_Original.Height
        End If
        LogoResize_RETURNVALUESONLY = New Size(Nuevo_Ancho, Nuevo_Alto)
    End Function

    Overrides ReadOnly Property LayoutEngine As System.Windows.Forms.Layout.LayoutEngine
        Get
            ' The engine is chosen from MODO each time this is read. A MODO other than NORMAL or
            ' FLOW returns Nothing.
            If (MODO = "NORMAL") Then
                Return LAYOUT_NORMAL
            ElseIf (MODO = "FLOW") Then
                Return LAYOUT_FLOW
            End If
        End Get
    End Property


    Private Sub PELLAREL_FlowPanel_SizeChanged(sender As Object, e As System.EventArgs) Handles MyBase.SizeChanged
        If FLOW_ALIGN = "NORMAL" Then Me.Padding = New Padding(0)
        If FLOW_ALIGN = "CENTER" Then
            If Me.Controls.Count > 0 Then
                Me.SuspendLayout()
                ' The current left padding is added back because the children have already been
                ' shifted by it.
                Dim AnchoDisponible As Integer = Me.ClientRectangle.Width + Me.Padding.Left
                Dim BordeDerechoMaximo As Integer = 0
                For I = 0 To Me.Controls.Count - 1
                    Dim BordeDerecho As Integer = Me.Controls(I).Location.X + Me.Controls(I).ClientRectangle.Width
                    ' While right edges keep growing, the loop is still in the first row. The
                    ' first control that does not extend the edge starts a new row, so the widest
                    ' first-row edge is known. Example: width 600, three children 150 wide, max
                    ' edge 450, padding (600-450)/2 = 75.
                    If (BordeDerechoMaximo < BordeDerecho) Then
                        BordeDerechoMaximo = BordeDerecho
                    Else
                        Dim CONTROLESJUNTOSWIDTH As Integer = (AnchoDisponible - BordeDerechoMaximo) / 2
                        Dim MARGENPADDING As Integer = Me.Controls(0).Margin.Left * I * 2
                        If Me.Padding.Left * 2 >= Me.Controls(0).ClientRectangle.Width + MARGENPADDING Then
                            'SI SOBRA ESPACIO DE MAS POR DONDE SE COLOCAN LOS CONTROLES
                            CONTROLESJUNTOSWIDTH = CONTROLESJUNTOSWIDTH - (Me.Controls(0).ClientRectangle.Width + MARGENPADDING)
                        End If
                        Me.Padding = New Padding(CONTROLESJUNTOSWIDTH, 0, 0, 0)
                        Me.ResumeLayout()
                        Exit Sub
                    End If
                Next
                ' No wrap was found, so the children fit in one row and the padding is cleared.
                Me.Padding = New Padding(0)
                Me.ResumeLayout()

            End If
        End If
    End Sub


    Private Sub PELLAREL_FlowPanel_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        If FLOW_ALIGN = "NORMAL" Then Me.Padding = New Padding(0)
        If FLOW_ALIGN = "CENTER" Then
            ' The centring is re-run on layout only while Inicio's Panel1 is visible.
            If Inicio.Panel1.Visible = True Then
                PELLAREL_FlowPanel_SizeChanged(Nothing, Nothing)
            End If

        End If
    End Sub
End Class
