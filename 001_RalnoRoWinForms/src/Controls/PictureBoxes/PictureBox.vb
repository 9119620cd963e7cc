Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.PictureBoxes
    ''' <summary>
    ''' An image in its cell, scaled to fit, with a border until HideBorder.
    ''' </summary>
    Public Class PictureBox
        Inherits BaseControl

        ''' <summary>
        ''' Zoom scales the image to fit the cell while keeping its proportions, and FixedSingle
        ''' draws the border that HideBorder removes.
        ''' </summary>
        Private ReadOnly _pictureBox As New System.Windows.Forms.PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle}

        Public Sub New()
            MyBase.New()
            Me.DefaultTabStop = False
            Me.Controls.Add(_pictureBox)
        End Sub

        Public Property Image As Image
            Get
                Return _pictureBox.Image
            End Get
            Set(value As Image)
                _pictureBox.Image = value
            End Set
        End Property

        Public Property Bitmap As Bitmap
            Get
                ' An image that is not a Bitmap reads back as Nothing here, although Image still
                ' returns it.
                Return TryCast(_pictureBox.Image, Bitmap)
            End Get
            Set(value As Bitmap)
                _pictureBox.Image = value
            End Set
        End Property

        ''' <summary>
        ''' Only the border is removed; no member here puts it back.
        ''' </summary>
        Public Sub HideBorder()
            _pictureBox.BorderStyle = BorderStyle.None
        End Sub
    End Class
End Namespace
