' Lays out one radio button per item in a vertical strip (bPanel) and scrolls it inside a
' fixed-height viewport (subPanel) by changing the strip's Top, which is kept between 0 and
' viewport height minus strip height. OnItemChanged builds or updates the buttons and sizes the
' strip, the panels around it and the scroll buttons. The up and down clicks move the strip one
' button pitch (ButtonHeight + ButtonsSpace) at a time and snap to button edges, while MovePanel
' moves it by any signed delta. IsSizeFixed is checked by every scrolling path: when the whole
' strip fits, Top is simply reset to 0. ButtonIsVisible and ButtonEnsureVisible apply the same
' visibility test to an item's Radio button.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class MaxTabbedPanelVert

    Public Sub New()

        'Inizializzazione dei componenti
        InitializeComponent()

    End Sub

#Region " PUBBLIC OVERRIDES "

    ''' <summary>
    ''' Passing Nothing rebuilds every button and re-lays out the strip; passing an item only
    ''' refreshes that item's existing button, without touching its visibility or position, so
    ''' showing or hiding an item needs a call with Nothing.
    ''' </summary>
    Public Overrides Sub OnItemChanged(ByVal item As MaxTabbedItem)

        'un item è cambiato:
        'se l'item è nullo, pulisci e crea i pulsanti in base agli Items
        'altrimenti aggiorna il pulsante corrispondente

        If Me.Items IsNot Nothing Then
            If item Is Nothing Then
                ' Counts the hidden items met so far, so that visible buttons stack without gaps.
                Dim aziPrimoVisibile As Integer = 0
                ClearButtons()
                ' The strip is one button wide with a ButtonsSpace margin on each side, matching
                ' btn.Left below.
                Me.bPanel.Width = Me.ButtonWidth + Me.ButtonsSpace * 2
                'Next create the buttons from existing items
                For i As Integer = 0 To Me.Items.Count - 1

                    Dim btn As New RadioButton
                    Dim c = Me.Items(i)


                    ' A hidden item is counted before its Top is computed, so it lands on the
                    ' previous visible button's slot, where it is invisible and takes no space.
                    If Not c.Visibile Then
                        aziPrimoVisibile += 1
                    End If
                    'Turn the data into a button
                    btn.Visible = c.Visibile
                    btn.AutoSize = False
                    btn.Appearance = Appearance.Button
                    btn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
                    btn.Font = Me.ButtonsFont

                    btn.ForeColor = Me.ButtonsForeColor
                    btn.FlatAppearance.MouseDownBackColor = Me.ButtonsMouseDownBackColor

                    btn.FlatAppearance.MouseOverBackColor = Me.ButtonsMouseOverBackColor
                    btn.FlatAppearance.BorderColor = Me.ButtonsBorderColor
                    btn.FlatAppearance.BorderSize = Me.ButtonsBorderSize
                    btn.FlatAppearance.CheckedBackColor = Me.ButtonsCheckedBackColor
                    btn.BackColor = Me.ButtonsBackColor

                    btn.TextImageRelation = Me.ButtonsTextImageRelation
                    btn.ImageAlign = Me.ButtonsImageAlign
                    btn.TextAlign = Me.ButtonsTextAlign

                    btn.Image = c.Immagine
                    btn.Text = c.Text
                    btn.Name = c.Key
                    btn.Enabled = c.Enabled
                    btn.TabStop = False

                    'And now assign handlers (to determine focus and click events)
                    radio_Handlers(btn, True)

                    'Assign position properties to the controls

                    btn.Left = Me.ButtonsSpace
                    ' Each visible slot is one pitch below the last, plus a top margin; e.g.
                    ' ButtonHeight 40 and ButtonsSpace 4 put the third visible button at 2*44+4 =
                    ' 92.
                    btn.Top = (i - aziPrimoVisibile) * (Me.ButtonHeight + Me.ButtonsSpace) + Me.ButtonsSpace
                    btn.Width = Me.ButtonWidth
                    btn.Height = Me.ButtonHeight
                    Me.bPanel.Controls.Add(btn)
                    ' The height is reassigned on each pass, so the last pass leaves it at visible
                    ' count * pitch + ButtonsSpace; three visible buttons give 3*44+4 = 136, and
                    ' if every item is hidden it is just ButtonsSpace.
                    Me.bPanel.Height = (i - aziPrimoVisibile + 1) * (Me.ButtonHeight + Me.ButtonsSpace) + Me.ButtonsSpace
                    ' Storing the button on the item lets ButtonIsVisible and ButtonEnsureVisible
                    ' read its Top and Height later.
                    c.Radio = btn
                Next

                ' The viewport is inset by InternalBorderSize, and the outer bar is that much
                ' wider on each side, so the border colour shows on both edges of the strip.
                subPanel.Left = Me.InternalBorderSize
                subPanel.Width = bPanel.Width
                subPanel.BackColor = Me.ButtonsPanelBackColor

                BarPanel.BackColor = Me.InternalBorderColor
                BarPanel.Width = bPanel.Width + Me.InternalBorderSize * 2
                'Now set the button properties
                SetScrollButtonProp(ButtonUp)
                SetScrollButtonProp(ButtonDown)
            Else
                'trova il pulsante presente in lista di pulsanti radio
                Dim btn As New RadioButton
                ' Only a button whose key matches item.Key is changed; an unknown key is ignored.
                If FindButton(item.Key, btn) Then
                    btn.Image = item.Immagine
                    btn.Text = item.Text
                    btn.Name = item.Key
                    btn.Enabled = item.Enabled
                End If
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The pen is centred on the rectangle's outline, so insetting by half the pen width and
    ''' shrinking by a full width keeps the whole stroke inside the scroll button; e.g. border 4
    ''' gives a rectangle at (2,2) that is 4 pixels narrower and shorter. Width and Height are read
    ''' late-bound from sender.
    ''' </summary>
    Private Sub CustomBorderButtons(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ButtonUp.Paint, ButtonDown.Paint

        'Parametrizzazione delle dimensioni del bordo
        Dim cornerX As Integer = Me.InternalBorderSize / 2
        Dim cornerY As Integer = Me.InternalBorderSize / 2
        Dim rectLocation As New Point(cornerX, cornerY)
        Dim rectSize As New Size(sender.Width - Me.InternalBorderSize,
                                 sender.Height - Me.InternalBorderSize)
        'Creazione del Rettangolo da disegnare
        Dim rect As Rectangle = New Rectangle(rectLocation, rectSize)
        Using borderPen As New Pen(Me.InternalBorderColor, Me.InternalBorderSize)
            'Disegna il rettangolo
            e.Graphics.DrawRectangle(borderPen, rect)
        End Using
    End Sub


    Private Sub MaxBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Once the whole strip fits, any leftover scroll offset is cleared so no button stays cut
        ' off.
        If IsSizeFixed() Then
            Me.bPanel.Top = 0
        End If
    End Sub

    Public Shadows Sub MaxBar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyBase.MaxBar_Load(sender, e)
        ' The strip starts unscrolled at the viewport origin, after the base load has run.
        Me.bPanel.Location = New System.Drawing.Point(0, 0)

        Me.IsHorizontal = False
        MyBase.ExtPanel.Dock = DockStyle.Fill

    End Sub

    Private Function IsSizeFixed() As Boolean
        ' True means the strip is shorter than the viewport and no scrolling is possible.
        If Me.bPanel.Height < Me.subPanel.Height Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Sub ButtonEnsureVisible(ByVal index As Integer)
        'controlla se il pulstante è visibile.
        'se non lo è scorre fino a che non lo è
        If Me.IsButton(index) Then
            Dim TopBottoneVisibile As Integer = Me.Items(index).Radio.Top
            Dim Altezzabottone As Integer = Me.Items(index).Radio.Height

            'determinazione se è visibile
            Dim TopPanel As Integer = Me.bPanel.Top
            Dim HeightPanel As Integer = Me.subPanel.Height
            ' The button counts as visible only if its top is strictly below the viewport top and
            ' its bottom plus one ButtonsSpace is strictly above the viewport bottom, both in
            ' viewport coordinates (strip Top added).
            If TopBottoneVisibile + TopPanel > 0 And TopBottoneVisibile + Altezzabottone + Me.ButtonsSpace + TopPanel < HeightPanel Then
                'il bottone è visibile, non esce niente

            Else
                'si sposta il pannello fino a che il bottone non è visibile.
                If TopBottoneVisibile + TopPanel < 0 Then

                    ' Scrolls so that the button's top lands ButtonsSpace below the viewport top;
                    ' a button at 92 with gap 4 gives Top -88.
                    Me.bPanel.Top = 0 - TopBottoneVisibile + Me.ButtonsSpace
                ElseIf TopBottoneVisibile + Altezzabottone + Me.ButtonsSpace > HeightPanel Then
                    ' Aligns the button's bottom plus one gap with the viewport bottom; viewport
                    ' 100 and a button at 92 with height 40 give Top 100-136 = -36.
                    Me.bPanel.Top = 0 - (TopBottoneVisibile + Altezzabottone + Me.ButtonsSpace) + HeightPanel

                End If
            End If
        End If


    End Sub

    Public Overrides Function ButtonIsVisible(ByVal index As Integer) As Boolean


        ' An index that IsButton rejects is reported as not visible.
        If Me.IsButton(index) Then
            Dim TopBottoneVisibile As Integer = Me.Items(index).Radio.Top
            Dim Altezzabottone As Integer = Me.Items(index).Radio.Height

            'determinazione se è visibile
            Dim TopPanel As Integer = Me.bPanel.Top
            Dim HeightPanel As Integer = Me.subPanel.Height
            If TopBottoneVisibile + TopPanel > 0 And TopBottoneVisibile + Altezzabottone + Me.ButtonsSpace + TopPanel < HeightPanel Then
                'il bottone è visibile, ritorna true
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If


    End Function


    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click

        ' With nothing to scroll, the click only re-anchors the strip at the top.
        If Me.IsSizeFixed() Then
            Me.bPanel.Top = 0
        Else
            'scroll
            Dim passo As Integer = Me.ButtonHeight + Me.ButtonsSpace
            Dim posizione As Integer = Me.bPanel.Top

            ' The distance past the last pitch boundary; if the strip sits between boundaries it
            ' moves only that far, so a button's top realigns with the gap. E.g. pitch 44 and Top
            ' -100 give 100 mod 44 = 12, so Top becomes -88; from -88 it moves a full pitch to
            ' -44.
            Dim delta As Integer = (0 - posizione) Mod passo
            If Not delta = 0 Then
                passo = delta
            End If
            posizione += passo
            ' The strip cannot move below its unscrolled position.
            If posizione > 0 Then
                posizione = 0
            End If
            Me.bPanel.Top = posizione
        End If
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click

        If Me.IsSizeFixed() Then
            Me.bPanel.Top = 0
        Else
            'scroll
            Dim AltezzaMassima = Me.subPanel.Height
            Dim passo As Integer = Me.ButtonHeight + Me.ButtonsSpace
            Dim posizione As Integer = Me.bPanel.Top


            ' Aligned means the viewport bottom sits ButtonsSpace below a button's bottom, i.e.
            ' this remainder equals ButtonsSpace; otherwise the move is shortened or lengthened to
            ' reach that alignment. E.g. pitch 44, gap 4, viewport 100, Top 0: 100 mod 44 = 12,
            ' the move is 44-8 = 36, and Top -36 leaves 136 mod 44 = 4.
            Dim delta As Integer = (0 - posizione + AltezzaMassima) Mod passo
            If Not delta = Me.ButtonsSpace Then
                passo = passo - (delta - Me.ButtonsSpace)
            End If
            posizione -= passo
            ' Stops the strip's end from rising above the viewport bottom; a strip of 136 in a
            ' viewport of 100 cannot go below Top -36.
            If posizione + Me.bPanel.Height < AltezzaMassima Then
                posizione = AltezzaMassima - Me.bPanel.Height
            End If
            Me.bPanel.Top = posizione
        End If
    End Sub
#Region " MaxScrollButtons properties and methods "

    Private Sub MaxSkinBtnScrollDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonDown.MouseDown
        ' The highlighted image is shown only while scrolling is possible; ImageKey is set
        ' late-bound on sender.
        If Not Me.IsSizeFixed() Then
            sender.ImageKey = "DOWN_OVER"
        End If
    End Sub

    Private Sub MaxSkinBtnScrollUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonUp.MouseDown
        If Not Me.IsSizeFixed() Then
            sender.ImageKey = "UP_OVER"
        End If
    End Sub

    Private Sub MaxSkinBtnScrollDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonDown.MouseUp
    End Sub

    Private Sub MaxSkinBtnScrollUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonUp.MouseUp
    End Sub

    Private Sub MaxSkinBtnScrollDown_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDown.MouseHover
        If Not Me.IsSizeFixed() Then
            sender.ImageKey = "DOWN_OVER"
        End If
    End Sub

    Private Sub MaxSkinBtnScrollUp_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUp.MouseHover
        If Not Me.IsSizeFixed() Then
            sender.ImageKey = "UP_OVER"
        End If
    End Sub

    Private Sub MaxSkinBtnScrollDown_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDown.MouseLeave
        ' Leaving always restores the normal image, whether or not a highlight was set.
        sender.ImageKey = "DOWN"
    End Sub

    Private Sub MaxSkinBtnScrollUp_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUp.MouseLeave
        sender.ImageKey = "UP"
    End Sub

#End Region

    Public Overrides Sub timScroll_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.timScroll_Tick(sender, e)
        ' While KineMoving is set, each tick appends the current strip Top to KineSteps after the
        ' base tick has run.
        If Me.KineMoving Then
            Me.KineSteps.Add(Me.bPanel.Top)
        End If
    End Sub
    ''' <summary>
    ''' Adds a signed delta to the strip Top and clamps the result between viewport height minus
    ''' strip height and 0. E.g. viewport 100, strip 136, Top -20: delta +30 gives 10, clamped to 0;
    ''' delta -30 gives -50, clamped to -36.
    ''' </summary>
    Public Overrides Sub MovePanel(ByVal delta As Integer)
        'Muove il pannello Generando una X di spostamento
        'Creare la traiettoria di scroll legge nella direzione 1 e sposta tutto secondo il blocco
        'lo scroll allora è gestito a gradini, almeno per ora
        'Ottiene il delta coordinata (con segno x>0 per right down)
        Dim p As Integer = Me.bPanel.Top
        If IsSizeFixed() Then

            Me.bPanel.Top = 0
        Else
            Dim ph As Integer = bPanel.Height
            Dim l As Integer
            l = p + delta
            'Ok ora l è la possibile nuova posizione
            'Controllo se l'uscita della label dal control è minore del secondo pulsante
            If l > 0 Then
                l = 0
            End If
            'Ottngo l'altezza del contenitore e dell'aea
            Dim pha As Integer = subPanel.Height

            'Posizione+delta < altezza effettiva
            If (l + ph) < pha Then
                l = pha - ph
            End If
            'Aggiorno la posizione della label
            bPanel.Top = l

        End If

    End Sub

End Class
