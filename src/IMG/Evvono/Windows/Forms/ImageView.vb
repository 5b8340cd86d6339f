' A user control that lists the image files of a folder, and optionally its subfolders, in a
' ListView with thumbnails and columns for type, colour format, size, folder and file name.
' Setting Folder is the one rebuild path: it clears the list and both image lists, rescans through
' AddImages, and restores the selection by index when the folder is unchanged. Changing Recursive
' or ThumbnailSize, converting, deleting and dropping files all end by reassigning Folder. The
' context menu and double click raise ImageSelected with the number parsed from an item's text
' after its leading space, and column clicks re-sort through a comparer and shade the sort column.
Imports System.Text.RegularExpressions
Imports Crownwood.DotNetMagic.Menus
Imports Crownwood.DotNetMagic.Common
Imports System.IO
Imports Evvono.Drawing
Imports Tool = IMG.Tool

Namespace Evvono.Windows.Forms
    Public Class ImageView

        ''' <summary>
        ''' ImageID is the item text after its first character, read with Val, so text with no
        ''' leading digits yields 0.
        ''' </summary>
        Public Event ImageSelected(ByVal sender As Object, ByVal ImageID As Integer)
        Public Event SelectionChanged As EventHandler

        Public Sub New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ' _SortBy already starts at 0, so this call finds the same column, flips _Reverse to
            ' True and installs a comparer that sorts column 0 in reverse before any item exists.
            Images_ColumnClick(Images, New System.Windows.Forms.ColumnClickEventArgs(0))

            ' Thumbnails are rendered at 255 × 255 in AddImages, and the ImageList scales them to
            ' this size when drawing.
            LargeImages.ImageSize = New Size(64, 64)

            ' The three conversion commands share ImageConvert, which tells them apart by their
            ' position in CtxCnvMenu. The order BMP, JPG, PNG must therefore match the index cases
            ' there.
            CtxSelMenu = New MenuCommand("Select", "Select this image", Shortcut.None, AddressOf ImageSelect)
            CtxCnvMenu = New MenuCommand("Convert To", "Convert to another format")
            CtxCnvMenu.MenuCommands.AddRange(New MenuCommand() {New MenuCommand("BMP", "Convert to Bitmap", Shortcut.None, AddressOf ImageConvert), _
                                                                New MenuCommand("JPG", "Convert to Joint Photographic Experts Group image format", Shortcut.None, AddressOf ImageConvert), _
                                                                New MenuCommand("PNG", "Convert to Portable Network Graphic", Shortcut.None, AddressOf ImageConvert)})
            CtxMenu.MenuCommands.AddRange(New MenuCommand() {CtxSelMenu, _
                                                             New MenuCommand("Delete", "Delete selected image", Shortcut.None, AddressOf ImageDelete), _
                                                             New MenuCommand("-"), _
                                                             CtxCnvMenu})
        End Sub

        ''' <summary>
        ''' Built once in the constructor. CtxSelMenu is kept so the right-click handler can toggle
        ''' it, and CtxCnvMenu is kept so ImageConvert can look up the sender's index.
        ''' </summary>
        Private CtxMenu As New PopupMenu
        Private CtxSelMenu, CtxCnvMenu As MenuCommand
        Private Sub ImageSelect(ByVal sender As Object, ByVal e As EventArgs)
            ' Reads the first selected item. The Select command is enabled only when exactly one
            ' item is selected.
            RaiseEvent ImageSelected(Me, CInt(Val(Images.SelectedItems(0).Text.Substring(1))))
        End Sub

        ''' <summary>
        ''' Clears the current selection, then selects every item whose number equals Image. Unlike
        ''' Val, CInt needs the text after the leading space to be numeric.
        ''' </summary>
        Public Sub SelectImageByID(ByVal Image As Integer)
            Dim Item As ListViewItem
            For Each Item In Images.SelectedItems
                Item.Selected = False
            Next

            For Each Item In Images.Items
                If CInt(Item.Text.Substring(1)) = Image Then Item.Selected = True
            Next
        End Sub

        ''' <summary>
        ''' For each selected file, the handler copies the pixels, writes a sibling file with the
        ''' chosen extension, and removes the original when the extension differs. It then rebuilds
        ''' the list.
        ''' </summary>
        Private Sub ImageConvert(ByVal sender As Object, ByVal e As EventArgs)
            Dim Item As ListViewItem
            For Each Item In Images.SelectedItems
                Dim img As Bitmap = BitmapImporter.LoadImage(Item.Tag.ToString)
                ' The pixels are drawn into a fresh bitmap of the same size and format, so the
                ' loaded image can be disposed before the new file is created and saved from n.
                Dim n As New Bitmap(img.Width, img.Height, img.PixelFormat)
                Dim g As Graphics = Graphics.FromImage(n)
                g.DrawImage(img, 0, 0)
                img.Dispose()

                Dim Name As String = Path.Combine(Path.GetDirectoryName(Item.Tag.ToString), Path.GetFileNameWithoutExtension(Item.Tag.ToString))
                Dim Ext As String

                ' The sender's index in the submenu picks the extension: 0 is .bmp, 1 is .jpg and
                ' 2 is .png.
                Select Case CtxCnvMenu.MenuCommands.IndexOf(sender)
                    Case 0 : Ext = ".bmp"
                    Case 1 : Ext = ".jpg"
                    Case 2 : Ext = ".png"
                End Select

                Dim f As Stream = File.Create(Name & Ext)
                ' A failed save is swallowed, and the stream is closed either way.
                Try
                    Select Case CtxCnvMenu.MenuCommands.IndexOf(sender)
                        Case 0 : n.Save(f, Imaging.ImageFormat.Bmp)
                        Case 1 : n.Save(f, Imaging.ImageFormat.Jpeg)
                        Case 2 : n.Save(f, Imaging.ImageFormat.Png)
                    End Select
                Catch ex As Exception
                End Try
                f.Close()

                ' The comparison uses the lowercased original extension. For example, converting
                ' "a.jpeg" to JPG writes "a.jpg" and deletes "a.jpeg", while converting "a.JPG" to
                ' JPG writes over the same name and deletes nothing.
                If Path.GetExtension(Item.Tag.ToString).ToLower <> Ext Then File.Delete(Item.Tag.ToString)
            Next
            Folder = _Folder
        End Sub

        Private Sub ImageDelete(ByVal sender As Object, ByVal e As EventArgs)
            RemoveSelected()
        End Sub

        Public Property ThumbnailSize() As Integer
            Get
                Return LargeImages.ImageSize.Width
            End Get
            Set(ByVal Value As Integer)
                ' Thumbnails are always square. The reassignment of Folder rebuilds the list so
                ' every thumbnail is added again at the new size.
                LargeImages.ImageSize = New Size(Value, Value)
                Folder = _Folder
            End Set
        End Property

        Public Property View() As System.Windows.Forms.View
            Get
                Return Images.View
            End Get
            Set(ByVal Value As System.Windows.Forms.View)
                ' SmallIcon is never used; it is shown as LargeIcon instead.
                If Value = System.Windows.Forms.View.SmallIcon Then Value = System.Windows.Forms.View.LargeIcon
                Images.View = Value
            End Set
        End Property

        ''' <summary>
        ''' The method matches an extension by checking that its first occurrence ends the string.
        ''' For example, in "a.png" (length 5), ".png" is found at 1, which equals 5 − 4. When no
        ''' case matches, the function returns Nothing.
        ''' </summary>
        Private Shared Function ImageType(ByVal type As String) As String
            If type.ToLower.IndexOf(".bmp") = type.Length - 4 Then Return "bitmap"
            If type.ToLower.IndexOf(".png") = type.Length - 4 Then Return "png"
            If type.ToLower.IndexOf(".jpg") = type.Length - 4 Or type.ToLower.IndexOf(".jpeg") = type.Length - 5 Then Return "jpeg"
            If type.ToLower.IndexOf(".tga") = type.Length - 4 Then Return "targa"
        End Function

        ''' <summary>
        ''' Maps a pixel format to the label shown in the colour column. Any format not listed
        ''' returns Nothing.
        ''' </summary>
        Private Shared Function ImageColors(ByVal type As Imaging.PixelFormat) As String
            Select Case type
                Case Imaging.PixelFormat.Alpha : Return "Alpha only"
                Case Imaging.PixelFormat.Format16bppArgb1555 : Return "15b R5G5B5A1"
                Case Imaging.PixelFormat.Format16bppGrayScale : Return "16b Grayscale"
                Case Imaging.PixelFormat.Format16bppRgb555 : Return "15b color"
                Case Imaging.PixelFormat.Format16bppRgb565 : Return "16b R5 G6 B5"
                Case Imaging.PixelFormat.Format1bppIndexed : Return "Monochrome"
                Case Imaging.PixelFormat.Format24bppRgb : Return "24b RGB"
                Case Imaging.PixelFormat.Format32bppArgb : Return "32b RGBA"
                Case Imaging.PixelFormat.Format32bppPArgb : Return "32b premult. RGBA"
                Case Imaging.PixelFormat.Format32bppRgb : Return "32b RGB"
                Case Imaging.PixelFormat.Format48bppRgb : Return "48b RGB"
                Case Imaging.PixelFormat.Format4bppIndexed : Return "4b indexed"
                Case Imaging.PixelFormat.Format64bppArgb : Return "64b RGBA"
                Case Imaging.PixelFormat.Format64bppPArgb : Return "64b premult. RGBA"
                Case Imaging.PixelFormat.Format8bppIndexed : Return "8b indexed"
                Case Imaging.PixelFormat.Indexed : Return "Indexed"
            End Select
        End Function

        ''' <summary>
        ''' For example, a physical size of 640 × 480 becomes "640 × 480".
        ''' </summary>
        Private Shared Function FormatSize(ByVal size As SizeF) As String
            Return CInt(size.Width).ToString & " × " & CInt(size.Height).ToString
        End Function

#Region " Folder "
        Private _Recursive As Boolean
        Public Property Recursive() As Boolean
            Get
                Return _Recursive
            End Get
            Set(ByVal Value As Boolean)
                ' Changing the flag rescans the current folder immediately.
                _Recursive = Value
                Folder = _Folder
            End Set
        End Property

        ''' <summary>
        ''' Each file whose path matches Tool.CorrectImages becomes an item titled with a space plus
        ''' capture group 1. The full path is stored in Tag, which the convert, delete and select
        ''' code all read.
        ''' </summary>
        Private Sub AddImages(ByVal Folder As String, ByVal Recursive As Boolean)
            Try
                Dim s As String
                For Each s In Directory.GetFiles(Folder)
                    Dim m As Match = Tool.CorrectImages.Match(s)
                    If m.Success Then
                        Dim Item As New ListViewItem(" " & m.Groups(1).Value)
                        Item.Tag = s
                        ' An item is added only after loading and thumbnail creation succeed. Any
                        ' failure skips just that file.
                        Try
                            Dim img As Bitmap = BitmapImporter.LoadImage(s)

                            ' The sub-items are added in column order, so indices 1 to 5 are type,
                            ' colours, size, folder and file name. The comparer and the shading
                            ' both index into this order.
                            Item.SubItems.Add(ImageType(s))
                            Item.SubItems.Add(ImageColors(img.PixelFormat))
                            Item.SubItems.Add(FormatSize(img.PhysicalDimension))
                            Item.SubItems.Add(FolderTreeView.GetLastPart(Path.GetDirectoryName(s)))
                            Item.SubItems.Add(Path.GetFileName(s))
                            Item.UseItemStyleForSubItems = False

                            Dim c As Color = Color.FromArgb(92, 92, 92)
                            Item.SubItems(1).ForeColor = c
                            Item.SubItems(2).ForeColor = c
                            Item.SubItems(3).ForeColor = c
                            Item.SubItems(4).ForeColor = c
                            Item.SubItems(5).ForeColor = c
                            ' Shades the current sort column for new items to match the shading
                            ' that ColumnClick applies.
                            Item.SubItems(_SortBy).BackColor = Color.FromArgb(247, 247, 247)

                            ' Scales the longer side to 255 and centres the image on a transparent
                            ' square. For example, a 510 × 255 image gives w = 255 and h = 255 ×
                            ' 255 / 510 = 127.5, drawn at (0, 63.75).
                            Dim timg As New Bitmap(255, 255, Imaging.PixelFormat.Format32bppArgb)
                            Dim g As Graphics = Graphics.FromImage(timg)
                            Dim w As Single = 255, h As Single = 256
                            If img.Width > img.Height Then
                                h = img.Height * 255 / img.Width
                            Else
                                w = img.Width * 255 / img.Height
                            End If

                            g.FillRectangle(Brushes.Transparent, 0, 0, 255, 255)
                            g.DrawImage(img, (255 - w) / 2, (255 - h) / 2, w, h)
                            img.Dispose()

                            ' The same bitmap goes into both lists, which are always cleared
                            ' together. This keeps their indices aligned, so one ImageIndex works
                            ' in every view.
                            Item.ImageIndex = LargeImages.Images.Add(timg, Color.Transparent)
                            SmallImages.Images.Add(timg, Color.Transparent)

                            Images.Items.Add(Item)
                        Catch : End Try
                    End If
                Next

                ' Subfolders are scanned depth-first with Recursive forced on. An error listing
                ' any folder ends the scan of that folder silently.
                If Recursive Then
                    Dim d As String
                    For Each d In Directory.GetDirectories(Folder)
                        AddImages(d, True)
                    Next
                End If
            Catch : End Try
        End Sub

        Private _Folder As String
        Public Property Folder() As String
            Get
                Return _Folder
            End Get
            Set(ByVal Value As String)
                ' Equality and the selected indices are captured before the list is cleared. This
                ' is because reassigning the same path is how the rest of the class refreshes the
                ' list.
                Dim equal As Boolean = _Folder = Value
                Dim sel() As Integer = New ArrayList(Images.SelectedIndices).ToArray(GetType(Integer))

                _Folder = Value
                Images.Items.Clear()
                LargeImages.Images.Clear()
                SmallImages.Images.Clear()
                If Directory.Exists(_Folder) Then AddImages(_Folder, _Recursive)

                ' The selection is restored by position only on a refresh. For example, if indices
                ' {2, 5} were selected and only 4 items remain, just index 2 is reselected.
                If equal Then
                    Dim s As Integer
                    For Each s In sel
                        If s < Images.Items.Count Then Images.Items(s).Selected = True
                    Next
                End If
            End Set
        End Property

#End Region

#Region " Sort by column "
        ''' <summary>
        ''' Sorts by the text of one sub-item, so numbers compare as text. For example, " 10" sorts
        ''' before " 9".
        ''' </summary>
        Private Class ListViewItemComparer
            Implements IComparer
            Private _ColumnID As Integer, _Reverse As Boolean
            Public Sub New(ByVal ColumnID As Integer, ByVal Reverse As Boolean)
                _ColumnID = ColumnID
                _Reverse = Reverse
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Compare = String.Compare(CType(x, ListViewItem).SubItems(_ColumnID).Text, CType(y, ListViewItem).SubItems(_ColumnID).Text)
                ' The result is assigned through the function name, and reverse order simply
                ' negates it.
                If _Reverse Then Return -Compare
            End Function
        End Class

        Private _SortBy As Integer = 0, _Reverse As Boolean = False

        ''' <summary>
        ''' Clicking the sort column again flips the direction. Clicking another column sorts
        ''' ascending, moves the shading and records that column.
        ''' </summary>
        Private Sub Images_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles Images.ColumnClick
            If _SortBy = e.Column Then
                _Reverse = Not _Reverse
            Else
                _Reverse = False

                ' paint
                Dim Item As ListViewItem
                For Each Item In Images.Items
                    Item.SubItems(_SortBy).BackColor = Color.White
                    Item.SubItems(e.Column).BackColor = Color.FromArgb(245, 245, 245)
                Next
                _SortBy = e.Column
            End If

            ' A new comparer is installed on each click, because the comparer fixes the column and
            ' direction when it is constructed.
            Images.ListViewItemSorter = New ListViewItemComparer(_SortBy, _Reverse)
            Images.Sort()

        End Sub
#End Region

#Region " Selection handling "
        Private Sub Images_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Images.SelectedIndexChanged
            RaiseEvent SelectionChanged(Me, System.EventArgs.Empty)
        End Sub

        Public ReadOnly Property SelectedItems() As ListView.SelectedListViewItemCollection
            Get
                Return Images.SelectedItems
            End Get
        End Property
#End Region

#Region " List view drag drop "
        Private Sub Images_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles Images.ItemDrag
            ' Only drags of this list's own items start a move of the whole selection.
            If TypeOf e.Item Is ListViewItem AndAlso CType(e.Item, ListViewItem).ListView Is Images Then
                Images.DoDragDrop(Images.SelectedItems, DragDropEffects.Move)
            End If
        End Sub

        Private Sub Images_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Images.DragOver
            ' A drop is accepted as a copy only when FolderTreeView.DroppedFiles returns a list
            ' for the data.
            If Not FolderTreeView.DroppedFiles(e.Data) Is Nothing Then e.Effect = DragDropEffects.Copy Else e.Effect = DragDropEffects.None
        End Sub

        Private Sub Images_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Images.DragDrop
            If Not FolderTreeView.DroppedFiles(e.Data) Is Nothing Then
                Dim s As String
                For Each s In FolderTreeView.DroppedFiles(e.Data)
                    ' Each dropped path that matches Tool.AllImages is passed to
                    ' Tool.AddAndConvertImage with the current folder. The list is rebuilt
                    ' afterwards.
                    If Tool.AllImages.IsMatch(s) Then Tool.AddAndConvertImage(s, Folder, Nothing)
                Next
            End If
            Folder = _Folder
        End Sub

#End Region

#Region " Functionality "
        Public Sub SelectAll()
            Dim Item As ListViewItem
            For Each Item In Images.Items
                Item.Selected = True
            Next
        End Sub

        ''' <summary>
        ''' Nothing happens with an empty selection. One confirmation is asked, worded for one image
        ''' or for several, and then the files themselves are deleted.
        ''' </summary>
        Public Sub RemoveSelected()
            If Images.SelectedItems.Count = 0 Then Exit Sub
            If Images.SelectedItems.Count = 1 AndAlso MessageBox.Show("Do you really want to delete this image?", "Delete", MessageBoxButtons.YesNo) = vbNo Then Exit Sub
            If Images.SelectedItems.Count > 1 AndAlso MessageBox.Show("Do you really want to delete those images?", "Delete", MessageBoxButtons.YesNo) = vbNo Then Exit Sub

            Dim Item As ListViewItem
            For Each Item In Images.SelectedItems
                Try : File.Delete(Item.Tag.ToString)
                Catch ex As IOException
                    ' Only an IOException is offered as continuable. Answering No returns at once,
                    ' before the rebuild below.
                    If MessageBox.Show("Failed to remove image: " & ex.Message & vbCrLf & vbCrLf & "Continue operation?", "Error", MessageBoxButtons.YesNo) = vbNo Then Exit Sub
                End Try
            Next
            Folder = _Folder
        End Sub
#End Region

#Region " Mouse right click "
        Private _RightClickItem As ListViewItem

        Private Sub Images_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Images.MouseUp
            If e.Button = MouseButtons.Right Then
                ' Select is hidden when this control sits directly in Tool.TheEditor. It is
                ' enabled only for a single selection, because ImageSelect reads SelectedItems(0).
                CtxSelMenu.Visible = Me.Parent IsNot Tool.TheEditor
                CtxSelMenu.Enabled = Images.SelectedIndices.Count = 1

                ' The mouse position is converted to screen coordinates, because TrackPopup is
                ' given a screen point.
                CtxMenu.TrackPopup(Images.PointToScreen(New Point(e.X, e.Y)))
            End If
        End Sub
#End Region

#Region " Mouse double click "
        Private Sub Images_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Images.DoubleClick
            RaiseEvent ImageSelected(Me, CInt(Val(Images.SelectedItems(0).Text.Substring(1))))
        End Sub
#End Region

#Region " Other events "
        Private Sub Images_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles Images.BeforeLabelEdit
            ' LabelEdit is off: with it on, Mono's ListView throws on a click of a selected item once the
            ' edit is cancelled. Any edit is cancelled here.
            e.CancelEdit = True
        End Sub
#End Region

    End Class
End Namespace
