' Shows a preview of an image file in a picture box, or a status message in a label when no path
' is given or loading fails. Setting the path loads the bitmap. In resize mode the bitmap is
' fitted into a 1024x1024 transparent canvas and stretched over a square box. Otherwise it is
' shown centered at its own size. Changing the mode lays out the box again and reloads the stored
' path.
Imports Evvono.Drawing

Namespace Evvono.Windows.Forms
	Partial Public Class ImagePreview
		Inherits System.Windows.Forms.UserControl

		''' <summary>
		''' _Image keeps the last path so a change of mode can reload it.
		''' </summary>
		Private _Image As String, _Resize As Boolean


		Public Sub New()
			InitializeComponent()
		End Sub

		Public WriteOnly Property Image() As String
			Set(ByVal Value As String)
				Me._Image = Value
				If Value Is Nothing OrElse Value = "" Then
					ErrorStatus = "[No image selected]"
				Else
					Try
						Dim RetImage As Bitmap = BitmapImporter.LoadImage(Value)

						If _Resize Then
							Dim RetPict As New Bitmap(1024, 1024, Imaging.PixelFormat.Format32bppArgb)
							Dim g As Graphics = Graphics.FromImage(RetPict)
							Dim ImgWidth As Single = 1024, ImgHeight As Single = 1024
							If RetImage.Width > RetImage.Height Then
								' For a 2048x1024 source, ImgHeight is 512, so the image is drawn
								' at (0,256) with size 1024x512.
								ImgHeight = RetImage.Height * 1024 / RetImage.Width
							Else
								ImgWidth = RetImage.Width * 1024 / RetImage.Height
							End If
							g.FillRectangle(Brushes.Transparent, 0, 0, 255, 255)
							g.DrawImage(RetImage, (1024 - ImgWidth) / 2, (1024 - ImgHeight) / 2, ImgWidth, ImgHeight)

							Pict.Image = RetPict
							Pict.SizeMode = PictureBoxSizeMode.StretchImage
						Else
							Pict.Image = RetImage
							Pict.SizeMode = PictureBoxSizeMode.CenterImage
						End If
						Label.Visible = False
						Pict.Visible = True
					Catch
						ErrorStatus = "[Error loading image]"
					End Try
				End If
			End Set
		End Property


		Public Property ResizeImage() As Boolean
			Get
				Return _Resize
			End Get
			Set(ByVal Value As Boolean)
				_Resize = Value
				' The box is laid out again: squared in resize mode, the full pane otherwise.
				OnResize(EventArgs.Empty)
				' Reloads the same path so the new mode takes effect at once.
				Image = _Image
			End Set
		End Property


		Public Property ErrorStatus() As String
			Get
				Return Label.Text
			End Get
			Set(ByVal Value As String)
				Label.Text = Value
				Pict.Visible = False
				Label.Visible = True
			End Set
		End Property


		Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
			MyBase.OnResize(e)
			Pict.Width = Me.ClientSize.Width : Pict.Height = Me.ClientSize.Height
			If _Resize Then
				If Me.Width > Me.Height Then
					' The box takes the shorter side: a 400x300 client gives a 300x300 box at left
					' 50.
					Pict.Width = Pict.Height
				Else
					Pict.Height = Pict.Width
				End If
			End If
			Pict.Left = (Me.ClientSize.Width - Pict.Width) \ 2
			Pict.Top = (Me.ClientSize.Height - Pict.Height) \ 2
		End Sub
	End Class
End Namespace
