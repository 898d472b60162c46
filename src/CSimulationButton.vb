''' <summary>
''' Draws its caption onto a fresh copy of the SimButton resource image shown in PictureBox1. The
''' text is greyed and the cursor changed when the control is disabled, and picture clicks are
''' re-raised as the control's own Click. Setting Text and changing Enabled both redraw through
''' UpdateCtrl. Resize keeps the control at the image's size.
''' </summary>
Friend Class CSimulationButton


    'BEGINN Textanzeige
    Private m_Text As String = "SimBtn"

    ''' <summary>
    ''' Shadows the base Text so the caption is painted into the image; every assignment redraws at
    ''' once.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    Public Shadows Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
            UpdateCtrl()
        End Set
    End Property
    'ENDE Textanzeige


    'BEGIN Eventhandler 
    '---------------------------------------------------------------------------------------------------------------------
    Public Shadows Event Click(ByVal sender As Object, _
                ByVal e As System.EventArgs) 'The Event Click.
    '---------------------------------------------------------------------------------------------------------------------
    'END Eventhandler 

    Public Sub New()
        ' Unterstützung des Windows Form-Designers.
        InitializeComponent()
        ' Bereich für eigene Initialisierungen

        MyInitialize()

    End Sub

    Private Sub MyInitialize()
        Me.BackColor = Color.Transparent

        ' First draw, using the default caption "SimBtn".
        UpdateCtrl()
    End Sub

    '---------------------------------------------------------------------------------------------------------------------
    Private Sub UpdateCtrl()
        Dim imgFromFile As Image
        Dim graph As Graphics
        Dim myFont As Font
        Dim myBrush As SolidBrush
        Dim rectF1 As Rectangle
        Dim format1 As StringFormat

        ' Each My.Resources access returns a new Bitmap, so drawing on it leaves the resource
        ' untouched.
        imgFromFile = My.Resources.SimButton
        Dim oldImage As Image = PictureBox1.Image
        PictureBox1.Image = imgFromFile
        ' The old image is disposed only after it is swapped out, so PictureBox1 never holds a
        ' disposed image.
        If oldImage IsNot Nothing Then oldImage.Dispose()
        graph = Graphics.FromImage(imgFromFile)
        myFont = New System.Drawing.Font("Arial", 12)
        ' The text band starts 5 pixels from the top, is 25 pixels high and spans the full width,
        ' centred horizontally. For a width of 100, the text centres at x = 50.
        rectF1 = New Rectangle(0, 5, Me.Width, 25)
        format1 = New StringFormat()
        format1.Alignment = StringAlignment.Center

        If Me.Enabled = True Then
            myBrush = New SolidBrush(Color.Black)
        Else
            myBrush = New SolidBrush(Color.LightGray)
        End If

        graph.DrawString(Me.m_Text, myFont, myBrush, rectF1, format1)
        graph.Dispose()
        myFont.Dispose()
        myBrush.Dispose()
        format1.Dispose()

        If Me.Enabled = True Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.No
        End If

    End Sub

    '---------------------------------------------------------------------------------------------------------------------
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' Sender is the button itself, not the picture box, for handlers of the shadowed Click.
        RaiseEvent Click(Me, New EventArgs())
    End Sub

    '---------------------------------------------------------------------------------------------------------------------
    Private Sub CSimulationButton_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        ' Redraw so the text colour and the cursor match the new enabled state.
        UpdateCtrl()
    End Sub
    '---------------------------------------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------------------------------------------
    Private Sub CSimulationButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The Using block disposes the copy loaded only to read its size. Setting Size to the
        ' value it already has raises no further Resize, so this settles after one pass.
        Using sizeImage As Image = My.Resources.SimButton
            Me.Size = sizeImage.Size
        End Using
    End Sub

    '---------------------------------------------------------------------------------------------------------------------

End Class
