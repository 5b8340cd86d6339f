Imports System.Drawing
Imports System.Drawing.Bitmap
Imports Evvono.Drawing.BitmapImporter
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports Evvono.Collections
Imports Evvono.Windows.Forms

Namespace IMG
    Public Class Tool : Inherits Evvono.Interfaces.Tool
        Friend Shared WithEvents TheEditor As Evvono.Interfaces.IEditor
        Shared TheTool As Tool
        Shared TheEditorVisible As Boolean
        Friend Shared TheInlineEditor As Editor

        Private Shared _BaseDir As String
        Friend Shared ImagesResources As New IntegerKeyedStringCollection
        ' The Correct Image Filename is : XXXXX.RC#IDNUM.EXT
        ' Where XXXXX = The Image Title
        ' IDNUM = Unique 6 Digit Number (e.g. 000042)
        ' EXT = Image Type File Extension (allowed -.bmp, .jpg, .jpeg, .tga, .Png)
        Friend Shared ReadOnly CorrectImages As New Regex(".*\.RC#(\d{6})(\.bmp|\.jpg|\.jpeg|\.tga|\.png)", RegexOptions.IgnoreCase)
        Friend Shared ReadOnly AllImages As New Regex("\.bmp|\.jpg|\.jpeg|\.tga|\.png", RegexOptions.IgnoreCase)
        Shared ID As Integer = 0
        Shared ToRenum As New ArrayList


        Public Sub New()
            MyBase.New("Images Resources")
            TheTool = Me
        End Sub

        Friend Shared ReadOnly Property Basedir() As String
            Get
                Return _BaseDir
            End Get
        End Property

        ' Gets All the Images with a Correct name
        Private Shared Sub FindImages(ByVal Folder As String, Optional ByRef ImgRes As IntegerKeyedStringCollection = Nothing)
            If ImgRes Is Nothing Then ImgRes = ImagesResources
            For Each file As String In Directory.GetFiles(Folder)
                Dim m As Match = CorrectImages.Match(file)
                If m.Success Then
                    Dim imgid As Integer = CInt(Val(m.Groups(1).Value))
                    ' The lock is taken only for the shared collection; a private collection built
                    ' by the refresh thread is not visible to other threads.
                    If ImgRes Is ImagesResources Then Threading.Monitor.Enter(ImagesResources)
                    If ImgRes.Contains(imgid) Then
                        ' A number already taken is not added again: the first file found keeps
                        ' it, and later ones are queued for RenumImages to give them fresh
                        ' numbers.
                        ToRenum.Add(file)
                    Else
                        ImgRes.Add(imgid, file)
                    End If
                    If ImgRes Is ImagesResources Then Threading.Monitor.Exit(ImagesResources)
                    ' Keeps ID one above the highest number seen, so a file numbered 000042 leaves
                    ' ID at 43 and later additions never reuse a scanned number.
                    If imgid >= ID Then ID = imgid + 1
                End If
            Next

            For Each dir As String In Directory.GetDirectories(Folder)
                FindImages(dir, ImgRes)
            Next
        End Sub

        ' Adds an Image to the corresponding Directory and the current Resources
        Friend Shared Sub AddAndConvertImage(ByVal file As String, Optional ByVal DestDir As String = "", Optional ByRef ImgRes As IntegerKeyedStringCollection = Nothing)
            If ImgRes Is Nothing Then ImgRes = ImagesResources
            ' ID is raised before use, so with ID at 43 after a scan the next image gets 000044.
            ID += 1
            Dim imgname As String = Path.GetFileNameWithoutExtension(file)

            Dim Matchs As Match = CorrectImages.Match(file)
            ' Drops an existing ".RC#nnnnnn" part, so "Tree.RC#000007.png" becomes
            ' "Tree.RC#000044.png" rather than carrying two tags; "tree.rc#000007.png" too.
            If Matchs.Success Then imgname = imgname.Substring(0, imgname.ToUpper.IndexOf(".RC#"))
            imgname &= ".RC#" & ID.ToString("000000") & Path.GetExtension(file)
            If ImgRes Is ImagesResources Then Threading.Monitor.Enter(ImagesResources)
            ' A correctly named file that no longer exists is skipped, and the lock is released
            ' before returning.
            If Matchs.Success And Not IO.File.Exists(file) Then
                If ImgRes Is ImagesResources Then Threading.Monitor.Exit(ImagesResources)
                Return
            End If

            ' The prefix test ignores case and compares full paths, whatever their separators, up to
            ' the separator after the images folder (so "images old" beside it is elsewhere).
            ' Files under the images folder are renamed in place; files from elsewhere are copied
            ' into DestDir. The lock is released also when the move or copy fails.
            Try
                If Path.GetFullPath(file).ToLower.IndexOf(Path.GetFullPath(Basedir).ToLower & Path.DirectorySeparatorChar) = 0 Then
                    If Matchs.Success Then
                        ' Drops the entry for the old number before the file is added again under its
                        ' new one; a duplicate leaves the number to the file that holds it.
                        Dim rmid As Integer = CInt(Val(Matchs.Groups(1).Value))
                        If ImgRes.Contains(rmid) AndAlso Path.GetFullPath(ImgRes(rmid)).ToLower = Path.GetFullPath(file).ToLower Then ImgRes.Remove(rmid)
                    End If
                    IO.File.Move(file, Path.Combine(Path.GetDirectoryName(file), imgname))
                    ImgRes.Add(ID, Path.Combine(Path.GetDirectoryName(file), imgname))
                Else
                    IO.File.Copy(file, Path.Combine(Path.GetFullPath(DestDir), imgname))
                    ImgRes.Add(ID, Path.Combine(Path.GetFullPath(DestDir), imgname))
                End If
            Finally
                If ImgRes Is ImagesResources Then Threading.Monitor.Exit(ImagesResources)
            End Try
        End Sub

        ' Search all the images in the  directory and subdir and convert them, 
        ' or add them to the resources
        Private Shared Sub ConvertImages(ByVal Folder As String, Optional ByRef ImgRes As IntegerKeyedStringCollection = Nothing)
            For Each file As String In Directory.GetFiles(Folder)
                Dim m As Match = CorrectImages.Match(file)
                ' Only image files without a correct name are converted; correctly named ones were
                ' already picked up by FindImages.
                If AllImages.IsMatch(file) And Not m.Success Then
                    'Adds it
                    AddAndConvertImage(file, , ImgRes)
                End If
            Next
            For Each dir As String In Directory.GetDirectories(Folder)
                ConvertImages(dir, ImgRes)
            Next
        End Sub

        Public Shared Function GetImagePath(ByVal ID As Integer) As String
            SyncLock ImagesResources
                Dim r As String = Nothing
                Try
                    r = ImagesResources(ID)
                Catch
                End Try
                ' An unknown number gives an empty string, never Nothing, because any lookup
                ' failure is swallowed.
                If r Is Nothing Then r = ""
                Return r
            End SyncLock
        End Function

        Public Shared Function GetImage(ByRef Prop As Integer, ByVal Value As Integer) As Bitmap
            ' Prop is set even when Value is 0, which means no image and returns Nothing.
            Prop = Value
            If Value = 0 Then Return Nothing
            Return LoadImage(GetImagePath(Value))
        End Function

        Public Shared Function GetEditor() As Editor
            TheInlineEditor.InitWithTheEditor()
            Return TheInlineEditor
        End Function

        Private Shared Sub RenumImages(Optional ByRef ImgRes As IntegerKeyedStringCollection = Nothing)
            For Each file As String In ToRenum
                AddAndConvertImage(file, , ImgRes)
            Next
            ' Emptying the queue stops the same files from being renumbered on the next scan.
            ToRenum.Clear()
        End Sub
#Region "Interface Implementation"

        Public Overrides Function Init(ByVal Basedir As String, ByVal XMLNode As System.Xml.XmlNode, ByVal ImageOffset As Integer) As Boolean
            _BaseDir = Path.Combine(Basedir, "images")
            If Not Directory.Exists(_BaseDir) Then Directory.CreateDirectory(_BaseDir)
            'Reads all files existing in images
            ImagesResources.Clear()
            ' Order matters: scanning first raises ID above every existing number, then duplicates
            ' and badly named files get numbers beyond it.
            FindImages(_BaseDir)
            RenumImages()
            ConvertImages(_BaseDir)

            _ImageOffset = ImageOffset
            _RootNode = New TreeNode(ToolName, _ImageOffset)
            AddHandler _RootNode.DoubleClick, AddressOf OnNodeDoubleClick
            TheEditor = New Editor(TheTool)
            TheInlineEditor = New Editor(TheTool)
            Return True
        End Function

        Private Shared Sub ThreadResourceRefresh()
            ' The new set is built without holding the shared lock and swapped in under it, so
            ' GetImagePath waits only during the swap. Each change notice starts a refresh; they run
            ' one at a time, since they share ID and ToRenum and rename the same files.
            Threading.Monitor.Enter(ToRenum)
            Dim NewImgRes As New IntegerKeyedStringCollection
            FindImages(_BaseDir, NewImgRes)
            RenumImages(NewImgRes)
            ConvertImages(_BaseDir, NewImgRes)
            SyncLock ImagesResources
                SyncLock NewImgRes
                    With ImagesResources
                        ' Makes Old Collection available for garbage collection
                        .Clear()
                        ImagesResources = NewImgRes
                        NewImgRes = New IntegerKeyedStringCollection
                    End With
                End SyncLock
            End SyncLock
            Threading.Monitor.Exit(ToRenum)
        End Sub

        Private Sub OnNodeDoubleClick(ByVal TreeView As System.Windows.Forms.TreeView, ByVal node As TreeNode, ByVal e As EventArgs)
            If TheEditorVisible Then
                Try
                    ' Activating an editor that has gone away throws MissingMemberException, so a
                    ' new editor is created instead.
                    InvokeEditorActivate(TheEditor)
                    TheEditorVisible = True
                Catch ex As MissingMemberException
                    InvokeNewEditorCreated(TheEditor)
                    TheEditorVisible = True
                End Try
            Else
                InvokeNewEditorCreated(TheEditor)
                TheEditorVisible = True
            End If
        End Sub

        Private Shared Sub OnEditorClosed(ByVal Edt As Evvono.Interfaces.IEditor) Handles TheEditor.HasBeenClosed
            TheEditorVisible = False
        End Sub

        Public Overloads Overrides ReadOnly Property NewItems() As MenuCommand()
            Get
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub PleaseRefresh(ByVal edt As Evvono.Interfaces.IEditor)
            ' The rescan may rename or copy many files, so it runs on its own thread.
            Dim rt As New Threading.Thread(AddressOf ThreadResourceRefresh)
            rt.Start()
        End Sub

        Public Overrides ReadOnly Property ToolNode() As TreeNode
            Get
                Return _RootNode
            End Get
        End Property

        Public Overrides Function UnInit() As Boolean

        End Function

        Public Overrides Sub WriteXML(ByVal Writer As System.Xml.XmlWriter)

        End Sub
#End Region
    End Class
End Namespace
