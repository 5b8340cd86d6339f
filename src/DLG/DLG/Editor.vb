' Hosts one dialog design surface: it keeps a flat list of every designed object, with the first
' one added as the root, and places the root inside a scrollable workspace panel. The Dialogs menu
' and the right-click menu send alignment, spacing, sizing, ordering and option commands to
' handlers that all start from FormattableObjects, the current resize-handle selection. Every edit
' clears the _Saved flag, and Save and LoadType set it again. Save turns the root and its children
' into Definition trees and writes them through Instancer, and LoadType and paste rebuild objects
' from such definitions. Cut, copy and paste share one clipboard on Tool, so it works across
' editors.
Imports System.ComponentModel

Namespace DLG
Public Class Editor : Implements IContainer
    ''' <summary>
    ''' Every designed object this editor tracks, the root and all its descendants, in one flat
    ''' list. An empty list is what makes the next Add treat its object as the root.
    ''' </summary>
    Private MyComponents As New ArrayList
#Region " Objects "
#Region " Properties and fields "
    ''' <summary>
    ''' The root object of the editing session. It is Nothing before the first Add and after the
    ''' root is removed, and FileName, Save and NotifyFocus all read it.
    ''' </summary>
    Private FirstComponent As DLG.Base.Object
    ''' <summary>
    ''' Holds the root's properties with WithEvents so that NameChanged keeps the title in step with
    ''' the root's name. Setting it to Nothing in Remove stops those events.
    ''' </summary>
    Private WithEvents FirstComponentProperties As DLG.Base.Object.IClassProperties
#End Region

    ''' <summary>
    ''' The top-level Dialogs menu, which the host gets through AdditionalMenu. FormatMenu_Update
    ''' refreshes it each time it pops up.
    ''' </summary>
    Private WithEvents FormatMenu As Evvono.Windows.Forms.MenuCommand
    ''' <summary>
    ''' Right-click menu for the selection. CreateFormatMenuContext rebuilds it, and ShowContextMenu
    ''' enables its items by position before showing it.
    ''' </summary>
    Private WithEvents FormatContextMenu As New Crownwood.DotNetMagic.Menus.PopupMenu

#Region " Create Format Menus "
    ''' <summary>
    ''' Builds the Dialogs menu tree. The number after imlFormat is an image index into that list.
    ''' Item positions matter, because FormatMenu_Update finds submenus and items by index, so
    ''' moving or inserting an entry (separators included) means changing those indexes too.
    ''' </summary>
    Private Sub CreateFormatMenu()
        Dim MenuCat As New Evvono.Windows.Forms.MenuCommand("&Align", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        MenuCat.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("Lefts", "Align Lefts", Shortcut.None, _
            AddressOf FormatA_Lefts, imlFormat, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Centers", "Align Centers", Shortcut.None, _
            AddressOf FormatA_Centers, imlFormat, 1, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Rights", "Align Rights", Shortcut.None, _
            AddressOf FormatA_Rights, imlFormat, 2, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Tops", "Align Tops", Shortcut.None, _
            AddressOf FormatA_Tops, imlFormat, 3, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Middles", "Align Middles", Shortcut.None, _
            AddressOf FormatA_Middles, imlFormat, 4, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Bottoms", "Align Bottoms", Shortcut.None, _
            AddressOf FormatA_Bottoms, imlFormat, 5, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Align to Grid", "Align to Grid", Shortcut.None, _
            AddressOf FormatA_Grid, imlFormat, 6, Nothing)})

        Dim MenuCatS As New Evvono.Windows.Forms.MenuCommand("&Make Same Size", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        MenuCatS.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("&Width", "Same Width", Shortcut.None, _
            AddressOf FormatM_Width, imlFormat, 7, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Height", "Same Height", Shortcut.None, _
            AddressOf FormatM_Height, imlFormat, 8, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Both", "Equal size", Shortcut.None, _
            AddressOf FormatM_Both, imlFormat, 9, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Size to &Grid", "Size to Grid", Shortcut.None, _
            AddressOf FormatM_Grid, imlFormat, 10, Nothing)})

        Dim MenuCatH As New Evvono.Windows.Forms.MenuCommand("&Horizontal Spacing", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        MenuCatH.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("&Make Equal", "Make Equal", Shortcut.None, _
        AddressOf FormatH_Equal, imlFormat, 11, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Increase", "Increase", Shortcut.None, _
        AddressOf FormatH_Increase, imlFormat, 12, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Decrease", "Decrease", Shortcut.None, _
        AddressOf FormatH_Decrease, imlFormat, 13, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Remove", "Remove", Shortcut.None, _
            AddressOf FormatH_Remove, imlFormat, 14, Nothing)})

        Dim MenuCatV As New Evvono.Windows.Forms.MenuCommand("&Vertical Spacing", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        MenuCatV.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("&Make Equal", "Make Equal", Shortcut.None, _
        AddressOf FormatV_Equal, imlFormat, 15, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Increase", "Increase", Shortcut.None, _
        AddressOf FormatV_Increase, imlFormat, 16, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Decrease", "Decrease", Shortcut.None, _
        AddressOf FormatV_Decrease, imlFormat, 17, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Remove", "Remove", Shortcut.None, _
            AddressOf FormatV_Remove, imlFormat, 18, Nothing)})

        Dim MenuCatC As New Evvono.Windows.Forms.MenuCommand("&Center in Form", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        MenuCatC.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("&Horizontally", "Center Horizontally", Shortcut.None, _
        AddressOf FormatC_CenterH, imlFormat, 19, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Vertically", "Center Vertically", Shortcut.None, _
        AddressOf FormatC_CenterV, imlFormat, 20, Nothing)})

        Dim MenuCatO As New Evvono.Windows.Forms.MenuCommand("&Order", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        MenuCatO.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("&Bring to Front", "Bring to Front", Shortcut.None, _
        AddressOf FormatO_BringToFront, imlFormat, 21, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Send to Back", "Send to Back", Shortcut.None, _
            AddressOf FormatO_SendToBack, imlFormat, 22, Nothing)})

        Dim MenuCatw As New Evvono.Windows.Forms.MenuCommand("&Options", "Dialogs options", Shortcut.None, Nothing, Nothing, 0, Nothing)
        MenuCatw.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("&Draw Grid", "", Shortcut.None, _
        AddressOf Options_DrawGridToggle, imlFormat, 27, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Snap to Grid", "", Shortcut.None, _
        AddressOf Options_SnapGridToggle, imlFormat, 28, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Grid Size", "", Shortcut.None, Nothing, imlFormat, 29, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Draw Dotted Frame", "", Shortcut.None, _
        AddressOf Options_DrawFrameToggle, imlFormat, 30, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Workspace Dimensions", "", Shortcut.None, Nothing, imlFormat, 31, Nothing)})

        ' Position 2 of the Options submenu is "Grid Size" and position 6 is "Workspace
        ' Dimensions". Their children all share one handler, which reads the chosen size back out
        ' of the item text, so each text must stay in the "width x height" form.
        MenuCatw.MenuCommands(2).MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("2 x 2", "", Shortcut.None, _
        AddressOf Options_GridSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("4 x 4", "", Shortcut.None, AddressOf Options_GridSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("8 x 8", "", Shortcut.None, AddressOf Options_GridSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("16 x 16", "", Shortcut.None, AddressOf Options_GridSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("24 x 24", "", Shortcut.None, AddressOf Options_GridSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("32 x 32", "", Shortcut.None, AddressOf Options_GridSize, Nothing, 0, Nothing)})
        MenuCatw.MenuCommands(6).MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("640 x 480", "", Shortcut.None, _
        AddressOf Options_WorkSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("800 x 600", "", Shortcut.None, _
            AddressOf Options_WorkSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("1024 x 768", "", Shortcut.None, _
            AddressOf Options_WorkSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("1152 x 864", "", Shortcut.None, _
            AddressOf Options_WorkSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("1280 x 1024", "", Shortcut.None, _
            AddressOf Options_WorkSize, Nothing, 0, Nothing), _
            New Evvono.Windows.Forms.MenuCommand("1600 x 1200", "", Shortcut.None, _
            AddressOf Options_WorkSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("1920 x 1440", "", Shortcut.None, _
            AddressOf Options_WorkSize, Nothing, 0, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("2048 x 1536", "", Shortcut.None, _
            AddressOf Options_WorkSize, Nothing, 0, Nothing)})

        ' The order here fixes the indexes FormatMenu_Update uses: 0 Options, 2 Align, 3 Make Same
        ' Size, 5 Horizontal Spacing, 6 Vertical Spacing, 8 Center, 10 Order. The odd positions
        ' are separators.
        FormatMenu = New Evvono.Windows.Forms.MenuCommand("&Dialogs", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        FormatMenu.MenuCommands.AddRange( _
        New Evvono.Windows.Forms.MenuCommand() _
            {MenuCatw, _
            New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
            MenuCat, _
            MenuCatS, _
            New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
            MenuCatH, _
            MenuCatV, _
            New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
            MenuCatC, _
            New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
            MenuCatO})
    End Sub

    ' Context menu for object(s)
    Private Sub CreateFormatMenuContext()
        Dim MenuCat As New Evvono.Windows.Forms.MenuCommand("&Align", "", Shortcut.None, Nothing, Nothing, 0, Nothing)
        ' A fresh popup replaces the instance created with the field, so calling this method again
        ' never doubles the items.
        FormatContextMenu = New Crownwood.DotNetMagic.Menus.PopupMenu
        ' ShowContextMenu enables these entries by index: 0 and 1 are the order commands, 3 and 4
        ' the grid commands, and 6 to 9 are cut, copy, paste and delete. The separators sit at 2
        ' and 5.
        FormatContextMenu.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() _
        {New Evvono.Windows.Forms.MenuCommand("&Bring to Front", "Bring to Front", Shortcut.None, _
        AddressOf FormatO_BringToFront, imlFormat, 21, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Send to Back", "Send to Back", Shortcut.None, _
        AddressOf FormatO_SendToBack, imlFormat, 22, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Align to &Grid", "Align to Grid", Shortcut.None, _
            AddressOf FormatA_Grid, imlFormat, 6, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("Size to &Grid", "Size to Grid", Shortcut.None, _
            AddressOf FormatM_Grid, imlFormat, 10, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Cut", "Cut Selected Object(s)", Shortcut.None, _
        AddressOf Popup_Cut, imlFormat, 23, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("C&opy", "Copy Selected Object(s)", Shortcut.None, _
            AddressOf Popup_Copy, imlFormat, 24, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Paste", "Paste", Shortcut.None, _
            AddressOf Popup_Paste, imlFormat, 25, Nothing), _
        New Evvono.Windows.Forms.MenuCommand("&Delete", "Delete Selected Objects()", Shortcut.None, _
            AddressOf Popup_Delete, imlFormat, 26, Nothing)})
    End Sub

    ''' <summary>
    ''' The four clipboard entries go through DoAction, so they behave exactly like the same
    ''' commands reached from the host's toolbar or menus.
    ''' </summary>
    Protected Sub Popup_Cut(ByVal sender As Object, ByVal e As EventArgs)
        DoAction(Tool.Action.CutObj)
    End Sub
    Protected Sub Popup_Paste(ByVal sender As Object, ByVal e As EventArgs)
        DoAction(Tool.Action.PasteObj)
    End Sub
    Protected Sub Popup_Copy(ByVal sender As Object, ByVal e As EventArgs)
        DoAction(Tool.Action.CopyObj)
    End Sub
    Protected Sub Popup_Delete(ByVal sender As Object, ByVal e As EventArgs)
        DoAction(Tool.Action.DeleteObj)
    End Sub
#End Region

    ''' <summary>
    ''' Enables each context-menu entry for the current selection, then opens the menu at the given
    ''' point.
    ''' </summary>
    Friend Sub ShowContextMenu(ByVal point As System.Drawing.Point)
        ' Nothing here means there is no selection, or that some selected object is inherited. In
        ' that case the order and grid commands stay disabled.
        Dim os() As Base.Object = FormattableObjects()
        Dim bObjs As Boolean = Not (os Is Nothing)
        Dim o As Base.Object
        Dim HasFC As Boolean = False
        If bObjs Then
            For Each o In os
                If o.Properties.IsFirstComponent Then HasFC = True
            Next
        End If

        ' Set Availability
        FormatContextMenu.MenuCommands(0).Enabled = bObjs And Not HasFC
        FormatContextMenu.MenuCommands(1).Enabled = bObjs And Not HasFC
        FormatContextMenu.MenuCommands(3).Enabled = bObjs And Not HasFC
        FormatContextMenu.MenuCommands(4).Enabled = bObjs

        ' The clipboard entries use the copiable selection, which can differ from the formattable
        ' one. For example, inherited objects can still be copied or deleted.
        os = Evvono.Windows.Forms.ResizeHandles.CopiableObjects
        FormatContextMenu.MenuCommands(6).Enabled = (os.Length > 0) And Not HasFC
        FormatContextMenu.MenuCommands(7).Enabled = (os.Length > 0) And Not HasFC
        ' Paste depends only on the shared clipboard holding at least one definition, not on the
        ' current selection.
        FormatContextMenu.MenuCommands(8).Enabled = (Not Tool.InternalClipboard Is Nothing) AndAlso (Tool.InternalClipboard.Length > 0)
        FormatContextMenu.MenuCommands(9).Enabled = os.Length > 0

        ' Then show it !!
        FormatContextMenu.TrackPopup(point)
    End Sub

#Region " Options "
    ''' <summary>
    ''' The option toggles only flip shared GlobalOptions flags. FormatMenu_Update shows their
    ''' current state as check marks the next time the menu opens.
    ''' </summary>
    Protected Sub Options_DrawGridToggle(ByVal sender As Object, ByVal e As EventArgs)
        GlobalOptions.DrawGrid = Not GlobalOptions.DrawGrid
    End Sub
    Protected Sub Options_SnapGridToggle(ByVal sender As Object, ByVal e As EventArgs)
        GlobalOptions.SnapToGrid = Not GlobalOptions.SnapToGrid
    End Sub
    Protected Sub Options_DrawFrameToggle(ByVal sender As Object, ByVal e As EventArgs)
        GlobalOptions.DrawDottedFrame = Not GlobalOptions.DrawDottedFrame
    End Sub
    ''' <summary>
    ''' Parses the clicked item's text. Val reads the leading number and stops at "x", and the part
    ''' after "x" gives the height, so "16 x 16" becomes 16 by 16.
    ''' </summary>
    Protected Sub Options_GridSize(ByVal sender As Object, ByVal e As EventArgs)
        Dim str As String = CType(sender, Evvono.Windows.Forms.MenuCommand).Text
        Dim Sz As New Size(CInt(Val(str)), CInt(Val(str.Substring(str.IndexOf("x") + 1))))
        GlobalOptions.GridSize = Sz
    End Sub
    ''' <summary>
    ''' Parses the text the same way ("1280 x 1024" gives 1280 by 1024). Unlike the grid size, the
    ''' workspace size is saved with the document, so the change marks the editor unsaved.
    ''' </summary>
    Protected Sub Options_WorkSize(ByVal sender As Object, ByVal e As EventArgs)
        Dim str As String = CType(sender, Evvono.Windows.Forms.MenuCommand).Text
        Dim Sz As New Size(CInt(Val(str)), CInt(Val(str.Substring(str.IndexOf("x") + 1))))
        GlobalOptions.WorkspaceDimensions = Sz
        _Saved = False
    End Sub

#End Region

#Region " Formats objects "
    ''' <summary>
    ''' Changes the z-order of each selected object's control within its own parent, in selection
    ''' order.
    ''' </summary>
    Protected Sub FormatO_BringToFront(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As Base.Object
        For Each obj In FormattableObjects()
            obj.Properties.BaseControl.BringToFront()
        Next
        _Saved = False
    End Sub
    Protected Sub FormatO_SendToBack(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As Base.Object
        For Each obj In FormattableObjects()
            obj.Properties.BaseControl.SendToBack()
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Centres each movable object across its parent by moving its resize-handle frame. For
    ''' example, a parent 400 wide and a frame 100 wide gives Left = (400 - 100) \ 2 = 150.
    ''' Immovable objects, such as the root, stay where they are.
    ''' </summary>
    Protected Sub FormatC_CenterH(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As Base.Object
        For Each obj In FormattableObjects()
            If obj.Properties.Moveable Then
                obj.Properties._ResizeHandles.Left = _
                    (obj.Properties.Parent.Width - obj.Properties._ResizeHandles.Width) \ 2
            End If
        Next
        _Saved = False
    End Sub
    Protected Sub FormatC_CenterV(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As Base.Object
        For Each obj In FormattableObjects()
            If obj.Properties.Moveable Then
                obj.Properties._ResizeHandles.Top = _
                    (obj.Properties.Parent.Height - obj.Properties._ResizeHandles.Height) \ 2
            End If
        Next
        _Saved = False
    End Sub

    ''' <summary>
    ''' Objs must already be sorted top to bottom, and Gaps(r) is the space wanted between Objs(r)
    ''' and Objs(r + 1). Each object is placed under the one just placed, so moves cascade down the
    ''' list. For example, a previous object with Top 10 and Height 20 and a gap of 8 gives a next
    ''' handle Top of 38 minus Border. The position is written to the handle frame, hence the Border
    ''' offset. A single object gives an empty Gaps array and nothing moves.
    ''' </summary>
    Protected Sub SetGapsV(ByVal Objs() As Base.Object, ByVal Gaps() As Integer)
        Dim r As Integer
        For r = 0 To Objs.Length - 2
            Objs(r + 1).Properties._ResizeHandles.Top = _
                CType(Objs(r), Control).Top + CType(Objs(r), Control).Height + Gaps(r) - Evvono.Windows.Forms.ResizeHandles.Border
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' After the sort, every gap is set to the space between the first two objects, so the rest
    ''' line up with that one spacing. For example, if the first two are 12 apart, each later object
    ''' ends up 12 below the one before it.
    ''' </summary>
    Protected Sub FormatV_Equal(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        ' Sort objects according to their vertical placement
        Array.Sort(RealObj, New PositionComparer(True))

        Dim r As Integer
        Dim Gaps(RealObj.Length - 2) As Integer
        ' Now calc gaps
        For r = 0 To RealObj.Length - 2
            Gaps(r) = CType(RealObj(1), Control).Top - CType(RealObj(0), Control).Top - CType(RealObj(0), Control).Height
        Next

        SetGapsV(RealObj, Gaps)
    End Sub
    ''' <summary>
    ''' Widens every existing vertical gap by one grid height. For example, a gap of 12 with an 8 by
    ''' 8 grid becomes 20.
    ''' </summary>
    Protected Sub FormatV_Increase(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        ' Sort objects according to their vertical placement
        Array.Sort(RealObj, New PositionComparer(True))

        Dim r As Integer
        Dim Gaps(RealObj.Length - 2) As Integer
        ' Now calc gaps
        For r = 0 To RealObj.Length - 2
            Gaps(r) = CType(RealObj(r + 1), Control).Top - CType(RealObj(r), Control).Top - CType(RealObj(r), Control).Height + GlobalOptions.GridSize.Height
        Next

        SetGapsV(RealObj, Gaps)
    End Sub
    ''' <summary>
    ''' Narrows every vertical gap by one grid height but never below zero. For example, a gap of 12
    ''' becomes 4, and a gap of 5 gives -3, which is clamped to 0 so the objects just touch.
    ''' </summary>
    Protected Sub FormatV_Decrease(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Array.Sort(RealObj, New PositionComparer(True))

        Dim r As Integer
        Dim Gaps(RealObj.Length - 2) As Integer
        For r = 0 To RealObj.Length - 2
            Gaps(r) = CType(RealObj(r + 1), Control).Top - CType(RealObj(r), Control).Top - CType(RealObj(r), Control).Height - GlobalOptions.GridSize.Height
            If Gaps(r) < 0 Then Gaps(r) = 0
        Next

        SetGapsV(RealObj, Gaps)
    End Sub
    ''' <summary>
    ''' A freshly sized Integer array holds only zeros, so each object is stacked directly against
    ''' the bottom of the one above it.
    ''' </summary>
    Protected Sub FormatV_Remove(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Array.Sort(RealObj, New PositionComparer(True))

        Dim Gaps(RealObj.Length - 2) As Integer

        SetGapsV(RealObj, Gaps)
    End Sub

    ''' <summary>
    ''' The horizontal counterpart of SetGapsV. Objs must be sorted left to right, and each object
    ''' is placed at the right edge of the previous one plus its gap, minus the handle Border.
    ''' </summary>
    Protected Sub SetGapsH(ByVal Objs() As Base.Object, ByVal Gaps() As Integer)
        Dim r As Integer
        For r = 0 To Objs.Length - 2
            Objs(r + 1).Properties._ResizeHandles.Left = _
            CType(Objs(r), Control).Left + CType(Objs(r), Control).Width + Gaps(r) - Evvono.Windows.Forms.ResizeHandles.Border
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Like FormatV_Equal: every horizontal gap becomes the gap between the two leftmost objects.
    ''' </summary>
    Protected Sub FormatH_Equal(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        ' Sort objects according to their horizontal placement
        Array.Sort(RealObj, New PositionComparer(False))

        Dim r As Integer
        Dim Gaps(RealObj.Length - 2) As Integer
        ' Now calc gaps
        For r = 0 To RealObj.Length - 2
            Gaps(r) = CType(RealObj(1), Control).Left - CType(RealObj(0), Control).Left - CType(RealObj(0), Control).Width
        Next

        SetGapsH(RealObj, Gaps)
    End Sub
    ''' <summary>
    ''' Widens each horizontal gap by one grid width. For example, a gap of 6 with a 4-wide grid
    ''' becomes 10.
    ''' </summary>
    Protected Sub FormatH_Increase(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        ' Sort objects according to their horizontal placement
        Array.Sort(RealObj, New PositionComparer(False))

        Dim r As Integer
        Dim Gaps(RealObj.Length - 2) As Integer
        ' Now calc gaps
        For r = 0 To RealObj.Length - 2
            Gaps(r) = CType(RealObj(r + 1), Control).Left - CType(RealObj(r), Control).Left - CType(RealObj(r), Control).Width + _
            GlobalOptions.GridSize.Width
        Next

        SetGapsH(RealObj, Gaps)
    End Sub
    ''' <summary>
    ''' Narrows each horizontal gap by one grid width, clamped at zero so objects never overlap
    ''' through this command.
    ''' </summary>
    Protected Sub FormatH_Decrease(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Array.Sort(RealObj, New PositionComparer(False))

        Dim r As Integer
        Dim Gaps(RealObj.Length - 2) As Integer
        For r = 0 To RealObj.Length - 2
            Gaps(r) = CType(RealObj(r + 1), Control).Left - CType(RealObj(r), Control).Left - CType(RealObj(r), Control).Width - _
            GlobalOptions.GridSize.Width
            If Gaps(r) < 0 Then Gaps(r) = 0
        Next

        SetGapsH(RealObj, Gaps)
    End Sub
    ''' <summary>
    ''' All gaps are zero, so the objects end up side by side with no space between them.
    ''' </summary>
    Protected Sub FormatH_Remove(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Array.Sort(RealObj, New PositionComparer(False))

        Dim Gaps(RealObj.Length - 2) As Integer

        SetGapsH(RealObj, Gaps)
    End Sub

    ''' <summary>
    ''' The first object in the selection is the reference for all the align and same-size commands,
    ''' and it keeps its own position. Only the others move to match it.
    ''' </summary>
    Protected Sub FormatA_Lefts(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim Pos As Integer = RealObj(0).Properties._ResizeHandles.Left
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Left = Pos
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Lines up the horizontal centres on the reference's centre. For example, a reference at Left
    ''' 100 and Width 50 gives a centre of 125, so a 30-wide object moves to Left 110. Integer
    ''' division can leave odd widths one pixel off.
    ''' </summary>
    Protected Sub FormatA_Centers(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim Pos As Integer = RealObj(0).Properties._ResizeHandles.Left + _
        RealObj(0).Properties._ResizeHandles.Width \ 2
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Left = _
            Pos - o.Properties._ResizeHandles.Width \ 2
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Lines up right edges: each object's Left becomes the reference's Right minus its own width.
    ''' </summary>
    Protected Sub FormatA_Rights(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim Pos As Integer = RealObj(0).Properties._ResizeHandles.Right
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Left = _
            Pos - o.Properties._ResizeHandles.Width
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Moves every object's top to the reference's top and leaves heights unchanged.
    ''' </summary>
    Protected Sub FormatA_Tops(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim Pos As Integer = RealObj(0).Properties._ResizeHandles.Top
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Top = Pos
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Lines up vertical centres the same way as FormatA_Centers, using Top and Height instead.
    ''' </summary>
    Protected Sub FormatA_Middles(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim Pos As Integer = RealObj(0).Properties._ResizeHandles.Top + _
        RealObj(0).Properties._ResizeHandles.Height \ 2
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Top = _
             Pos - o.Properties._ResizeHandles.Height \ 2
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Lines up bottom edges: each Top becomes the reference's Bottom minus the object's own
    ''' height.
    ''' </summary>
    Protected Sub FormatA_Bottoms(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim Pos As Integer = RealObj(0).Properties._ResizeHandles.Bottom
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Top = _
            Pos - o.Properties._ResizeHandles.Height
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Snaps the frame to the grid twice, once anchored on the top-left corner and once on the
    ''' bottom-right, then has the object recompute its relative values from the new bounds.
    ''' </summary>
    Protected Sub FormatA_Grid(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Bounds = Evvono.Windows.Forms.ResizeHandles.AdjustRectWithGrid(o.Properties._ResizeHandles.Bounds, AnchorStyles.Top Or AnchorStyles.Left)
            o.Properties._ResizeHandles.Bounds = Evvono.Windows.Forms.ResizeHandles.AdjustRectWithGrid(o.Properties._ResizeHandles.Bounds, AnchorStyles.Bottom Or AnchorStyles.Right)
            o.Properties.RecalcRelativeValues()
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Gives each object the reference's width. The reference is read fresh on each pass, but its
    ''' own width never changes, so the order does not matter. After each change the object
    ''' recomputes its relative values.
    ''' </summary>
    Protected Sub FormatM_Width(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Width = RealObj(0).Properties._ResizeHandles.Width
            o.Properties.RecalcRelativeValues()
        Next
        _Saved = False
    End Sub
    Protected Sub FormatM_Height(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Height = RealObj(0).Properties._ResizeHandles.Height
            o.Properties.RecalcRelativeValues()
        Next
        _Saved = False
    End Sub
    Protected Sub FormatM_Both(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Size = RealObj(0).Properties._ResizeHandles.Size
            o.Properties.RecalcRelativeValues()
        Next
        _Saved = False
    End Sub
    ''' <summary>
    ''' Snaps only the bottom-right corner to the grid, so the size changes and the top-left corner
    ''' is meant to stay put.
    ''' </summary>
    Protected Sub FormatM_Grid(ByVal sender As Object, ByVal e As EventArgs)
        Dim RealObj() As Base.Object = FormattableObjects()
        Dim o As Base.Object
        For Each o In RealObj
            o.Properties._ResizeHandles.Bounds = Evvono.Windows.Forms.ResizeHandles.AdjustRectWithGrid(o.Properties._ResizeHandles.Bounds, AnchorStyles.Bottom Or AnchorStyles.Right)
            o.Properties.RecalcRelativeValues()
        Next
        _Saved = False
    End Sub
#End Region

    ''' <summary>
    ''' Runs each time the Dialogs menu opens and sets enabled and checked states from the current
    ''' selection and options, so the handlers can assume a usable selection when their items are
    ''' clickable.
    ''' </summary>
    Private Sub FormatMenu_Update(ByVal sender As Crownwood.DotNetMagic.Menus.MenuCommand) Handles FormatMenu.PopupStart
        Dim objs() As Base.Object = FormattableObjects()
        Dim HasSelection As Boolean = Not (objs Is Nothing)
        ' HasSeveral is true only when two or more objects are selected. The commands that
        ' compare objects need that many.
        Dim HasSeveral As Boolean = (HasSelection AndAlso objs.Length > 1)
        Dim RealObj As Base.Object
        Dim isFirst As Boolean = False
        Dim MyCol As Crownwood.DotNetMagic.Menus.MenuCommandCollection = sender.MenuCommands
        Dim SameParent As Boolean = HasSelection
        Dim Parent As Windows.Forms.Control = Nothing

        ' Check if some objects is a FirstComponent
        If HasSelection Then
            For Each RealObj In objs
                If RealObj.Properties.IsFirstComponent Then isFirst = True
                ' Check if all components are in the same parent
                If Parent Is Nothing Then
                    Parent = RealObj.Properties.Parent
                ElseIf Parent IsNot RealObj.Properties.Parent Then
                    ' SameParent turns false as soon as two selected objects have different parents.
                    ' Aligning, spacing and centring then stay disabled, because they compare
                    ' positions within one parent.
                    SameParent = False
                End If
            Next
        End If

        ' Set availability
        Dim mi As Evvono.Windows.Forms.MenuCommand
        ' The Align loop enables every item, including the Align to Grid entry at index 8. The
        ' next line then overrides that entry on its own rule, so the two lines must stay in this
        ' order.
        For Each mi In MyCol(2).MenuCommands          ' Align
            mi.Enabled = HasSeveral And SameParent
        Next
        MyCol(2).MenuCommands(8).Enabled = HasSelection And Not isFirst        ' Align to grid

        For Each mi In MyCol(3).MenuCommands          ' Size
            mi.Enabled = HasSeveral
        Next
        ' Size to Grid (index 4 of the size submenu) works on any selection, the root included.
        MyCol(3).MenuCommands(4).Enabled = HasSelection        ' Size to grid


        For Each mi In MyCol(5).MenuCommands          ' HSpacing
            mi.Enabled = HasSeveral And SameParent
        Next
        For Each mi In MyCol(6).MenuCommands          ' VSpacing
            mi.Enabled = HasSeveral And SameParent
        Next
        ' Centring needs only one object, but not the root. Because it measures against the
        ' parent, all selected objects must share one.
        For Each mi In MyCol(8).MenuCommands          ' Center
            mi.Enabled = HasSelection And SameParent And Not isFirst
        Next
        For Each mi In MyCol(10).MenuCommands          ' Order
            mi.Enabled = HasSelection And Not isFirst
        Next

        ' Options+Dialogs
        MyCol(0).MenuCommands(0).Checked = GlobalOptions.DrawGrid
        MyCol(0).MenuCommands(1).Checked = GlobalOptions.SnapToGrid
        ' A grid item is checked when its leading number matches the grid width. Only the width is
        ' compared, which is enough because every listed grid is square.
        For Each mi In MyCol(0).MenuCommands(2).MenuCommands          ' Grid
            mi.Checked = ((CInt(Val(mi.Text)) = GlobalOptions.GridSize.Width))
        Next
        MyCol(0).MenuCommands(4).Checked = GlobalOptions.DrawDottedFrame
        ' Workspace items are matched on width alone. Each listed width appears only once, so at
        ' most one item is checked.
        For Each mi In MyCol(0).MenuCommands(6).MenuCommands          ' Workspace
            mi.Checked = ((CInt(Val(mi.Text)) = GlobalOptions.WorkspaceDimensions.Width))
        Next
    End Sub

#Region " Constructor "
    ''' <summary>
    ''' The steps run in this order: the designer controls must exist before the workspace is sized,
    ''' and the menus must be built before AdditionalMenu or ShowContextMenu use them. The editor
    ''' registers itself as Tool.CurrentEditor right away.
    ''' </summary>
    Protected Friend Sub New(ByVal _Tool As Evvono.Interfaces.Tool)
        MyBase.New(_Tool)
        _Title = FileName

        Me.InitializeComponent()

        Me.Location = New System.Drawing.Point(3, 3)

        OnWorkspaceDimensionChanged()
        Tool.ToolBar.Enabled = True
        Tool.PropBar.Enabled = True
        Tool.CurrentEditor = Me
        CreateFormatMenu()
        CreateFormatMenuContext()

        ' The property grid belongs to Tool and may be shared, so PropertyValueChanged checks
        ' whether this editor is current. The workspace event is raised through the properties
        ' class type, not through a single object.
        AddHandler Tool.PropGrid.PropertyValueChanged, AddressOf PropertyValueChanged
        AddHandler DLG.Base.Object.IClassProperties.WorkspaceDimensionChanged, AddressOf OnWorkspaceDimensionChanged
    End Sub
#End Region

#Region " When Workspace Dimension Changes "
    ''' <summary>
    ''' Sizes the design surface to the workspace plus a 20-pixel margin, then shows or hides each
    ''' scroll bar depending on whether the surface is larger than the visible filler area.
    ''' </summary>
    Private Sub OnWorkspaceDimensionChanged()
        BaseParent.Size = New Size(GlobalOptions.WorkspaceDimensions.Width + 20, _
            GlobalOptions.WorkspaceDimensions.Height + 20)

        ' Example: an 800 by 600 workspace gives a 820 by 620 surface. If the filler is 500 high,
        ' the vertical bar appears, and its Maximum is 620 - 500 + LargeChange. The largest Value
        ' a WinForms scroll bar reaches is Maximum - LargeChange + 1, so the whole overflow can be
        ' scrolled into view.
        If BaseParent.Height > Filler.ClientSize.Height Then
            If Not VScrollBar.Visible Then
                VScrollBar.Visible = True
                ' Shortens the horizontal bar when the vertical one appears, so the two do not
                ' overlap in the corner.
                HScrollBar.Width = (HScrollBar.Parent.ClientSize.Width - VScrollBar.Width)
            End If
            VScrollBar.Maximum = BaseParent.Height - Filler.ClientSize.Height + VScrollBar.LargeChange
        Else
            ' When the surface fits, it goes back to the top, so it cannot stay scrolled away with
            ' no bar to bring it back.
            BaseParent.Top = 0
            If VScrollBar.Visible Then
                VScrollBar.Visible = False
                HScrollBar.Width = HScrollBar.Parent.ClientSize.Width
            End If
        End If

        If BaseParent.Width > Filler.ClientSize.Width Then
            If Not HScrollBar.Visible Then
                HScrollBar.Visible = True
                VScrollBar.Height = VScrollBar.Parent.ClientSize.Height - HScrollBar.Height
            End If
            HScrollBar.Maximum = BaseParent.Width - Filler.ClientSize.Width + VScrollBar.LargeChange
        Else
            BaseParent.Left = 0
            If HScrollBar.Visible Then
                HScrollBar.Visible = False
                VScrollBar.Height = VScrollBar.Parent.ClientSize.Height
            End If
        End If

        BaseParent.Refresh()
        ' Once the surface has moved or resized, the root recomputes its absolute position values.
        If Not FirstComponent Is Nothing Then FirstComponent.Properties.RefreshAbsoluteValues()
    End Sub
    Private Sub Editor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        OnWorkspaceDimensionChanged()
    End Sub
    ''' <summary>
    ''' Handles both bars. The surface moves by the negative of each bar's value, so scrolling down
    ''' or right pulls the content up or left.
    ''' </summary>
    Private Sub HScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar.ValueChanged, VScrollBar.ValueChanged
        BaseParent.Left = -HScrollBar.Value
        BaseParent.Top = -VScrollBar.Value
        BaseParent.Invalidate()
    End Sub
    Private Sub Filler_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        OnWorkspaceDimensionChanged()
    End Sub
#End Region

    ''' <summary>
    ''' Any edit made in the property grid while this editor is current counts as an unsaved change.
    ''' </summary>
    Private Sub PropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        If Tool.CurrentEditor Is Me Then _Saved = False
    End Sub

    ''' <summary>
    ''' A change in selection can change what IsCapableOf reports, so the host is told to query it
    ''' again.
    ''' </summary>
    Friend Sub SelectedObjectsChanged()
        InvokeCapabilitiesChanged()
    End Sub

    Private Sub FirstComponentProperties_NameChanged(ByVal sender As DLG.Base.Object) Handles FirstComponentProperties.NameChanged
        _Title = FileName
    End Sub

    ''' <summary>
    ''' The title follows the root's name, with a generic label used while there is no root.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            If FirstComponent Is Nothing Then Return "Dialog Resource"
            Return FirstComponent.Properties.Name
        End Get
    End Property

    Public Sub RefreshTitle()
        _Title = FileName
    End Sub



#Region " Inner classes "

    ''' <summary>
    ''' A plain control that paints its own background and then a 3D border inset 7 pixels and
    ''' shifted 1 pixel. For example, a 100 by 80 client area gets its border drawn at (8, 8) with a
    ''' size of 86 by 66.
    ''' </summary>
    Private Class ContainerPanel : Inherits System.Windows.Forms.Control
        Public Sub New()
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        End Sub
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.FillRectangle(New SolidBrush(Me.BackColor), e.ClipRectangle)
            Dim rect As New Rectangle(ClientRectangle.X, ClientRectangle.Y, ClientRectangle.Width, ClientRectangle.Height)
            rect.Inflate(-7, -7)
            rect.Offset(1, 1)
            ControlPaint.DrawBorder3D(e.Graphics, rect)
        End Sub
    End Class

#End Region

#End Region

#Region " Structures "
#Region " Base.Object Comparer "
    ''' <summary>
    ''' Orders designed objects by their Top (when vertical) or Left property, so the spacing
    ''' commands can walk them in screen order. Objects with equal positions have no guaranteed
    ''' order.
    ''' </summary>
    Private Class PositionComparer : Implements IComparer
        Private _Vertical As Boolean
        Public Sub New(ByVal Vertical As Boolean)
            _Vertical = Vertical
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            If _Vertical Then
                Return DirectCast(x, Base.Object).Properties.Top.CompareTo( _
                        DirectCast(y, Base.Object).Properties.Top)
            Else
                Return DirectCast(x, Base.Object).Properties.Left.CompareTo( _
                        DirectCast(y, Base.Object).Properties.Left)
            End If
        End Function
    End Class
#End Region
#End Region

#Region " Save and load "
    ''' <summary>
    ''' Registers every designed object already inside obj, at any depth, without moving it. Casting
    ''' to IComponent selects the private IContainer Add, which only records the object, instead of
    ''' the public Add that would move it into a new parent and centre it.
    ''' </summary>
    Public Sub AddRecursive(ByVal obj As Base.Object)
        Dim Ctrl As Windows.Forms.Control
        For Each Ctrl In obj.Properties.ControlContainer
            ' The check looks for the DLG.Base.Object interface by name, so only designed objects
            ' are registered. Other controls in the container, such as resize handles, are
            ' skipped.
            If Not Ctrl.GetType().GetInterface("DLG.Base.Object") Is Nothing Then
                Add(CType(Ctrl, IComponent))
                If CType(Ctrl, Base.Object).CanBeContainer Then AddRecursive(CType(Ctrl, Base.Object))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces the current root with a new object of the named type. If a definition for that base
    ''' type exists, the new object is built from it and its children are registered.
    ''' </summary>
    Public Sub LoadType(ByVal Type As String)
        Evvono.Windows.Forms.ResizeHandles.DeselectAll()
        If Not FirstComponent Is Nothing Then
            ' The old root is taken off the surface first. Remove then clears FirstComponent and
            ' untracks it and its designed children, so the Add below can make the new object the
            ' root.
            BaseParent.Controls.Remove(CType(FirstComponent, Windows.Forms.Control))
            Remove(FirstComponent)
        End If
        Dim obj As Base.Object = Instancer.GetNew(Type)
        If Not obj Is Nothing Then
            Add(obj)
            If Instancer.Defs.Contains(obj.Properties.BaseType) Then
                Instancer.InitObject(obj, Instancer.Defs(obj.Properties.BaseType), False, False)
                If obj.CanBeContainer Then AddRecursive(obj)
            End If
            obj.Properties.BaseControl.Name = Type
            _Title = Type
            CType(obj, Windows.Forms.Control).Focus()
            Evvono.Windows.Forms.ResizeHandles.SelectObject(obj, False)
        End If
        ' A freshly loaded document matches what is stored, so this clears the unsaved state that
        ' Add set a few lines earlier.
        _Saved = True
    End Sub

    ''' <summary>
    ''' Builds the Definition tree for parent's children and assigns it to col through ByRef. A
    ''' parent that cannot be a container gets Nothing rather than an empty dictionary.
    ''' </summary>
    Friend Shared Sub AddChildren(ByRef col As Evvono.Collections.DefinitionDictionary, ByVal parent As Base.Object)
        col = New Evvono.Collections.DefinitionDictionary(Nothing)
        If parent.CanBeContainer Then
            Dim Items As IEnumerator = parent.Properties.ControlContainer.GetEnumerator()
            While Items.MoveNext()
                Dim obj As Base.Object
                ' A selected object sits inside a resize-handle wrapper in its container, so the
                ' real object is taken from the wrapper.
                If TypeOf Items.Current Is Evvono.Windows.Forms.ResizeHandles Then
                    obj = CType(Items.Current, Evvono.Windows.Forms.ResizeHandles).CurrentAnchoredObject
                Else
                    obj = CType(Items.Current, Base.Object)
                End If
                ' Objects that cannot be children, or that are read-only, are left out of the
                ' saved tree, and so are their descendants.
                If obj.CanBeChild And Not obj.Properties.[ReadOnly] Then
                    Dim Def As New Definition
                    Def.TopLevel = False
                    Def.Base = Evvono.ComponentModel.BaseTypes.String2BaseType(obj.Properties.BaseType)
                    Def.Type = obj.Properties.BaseType
                    ' For an inherited object only its inherited property set is stored, not its
                    ' full property set.
                    If obj.Properties.Inherited Then
                        Def.Properties = New Evvono.Collections.PropertyValueDictionary( _
                            Instancer.GetPropertiesValues(obj.Properties.InheritedProperties, False))
                    Else
                        Def.Properties = New Evvono.Collections.PropertyValueDictionary( _
                            Instancer.GetPropertiesValues(obj.Properties, False))
                    End If
                    Def.Name = obj.Properties.Name
                    ' The z-order is read from the item actually held in the container, which is
                    ' the wrapper when the object is selected, so the saved order matches the
                    ' screen.
                    Def.ZOrder = parent.Properties.ControlContainer.GetChildIndex(CType(Items.Current, Windows.Forms.Control))
                    AddChildren(Def.Children, obj)
                    col.Add(Def)
                End If
            End While
        Else
            col = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Creates or updates the root's definition in Instancer.Defs, keyed by the root's current
    ''' name, then writes every definition out. With no root it still writes and refreshes.
    ''' </summary>
    Public Sub Save()
        If Not FirstComponent Is Nothing Then
            Dim Def As Definition = Instancer.Defs(FirstComponent.Properties.Name)
            If Def Is Nothing Then
                Def = New Definition
                Def.Name = FirstComponent.Properties.Name
                Def.Base = Evvono.ComponentModel.BaseTypes.Type2BaseType(FirstComponent)
                Def.Type = FirstComponent.Properties.BaseType
                Instancer.Defs.Add(Def)
            End If
            ' The selection is cleared before the snapshot, so no resize handles are in the tree
            ' when it is captured.
            Evvono.Windows.Forms.ResizeHandles.DeselectAll()
            Def.Name = FirstComponent.Properties.Name
            Def.Properties = New Evvono.Collections.PropertyValueDictionary( _
                Instancer.GetPropertiesValues(FirstComponent.Properties, True))
            Def.TopLevel = True
            AddChildren(Def.Children, FirstComponent)
            Instancer.Defs(FirstComponent.Properties.Name) = Def
        End If
        Instancer.WriteXML()
        NeedRefresh()
        _Saved = True
    End Sub

#Region " IContainer "

#Region " Properties "
    ''' <summary>
    ''' A snapshot array of every tracked object. Changing it does not change the editor's list.
    ''' </summary>
    Public ReadOnly Property Items() As Base.Object()
        Get
            Return MyComponents.ToArray(GetType(Base.Object))
        End Get
    End Property

    Private ReadOnly Property ContainerComponents() As ComponentModel.ComponentCollection Implements System.ComponentModel.IContainer.Components
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' The name argument is not used. Every registration marks the editor unsaved and calls
    ''' OnGotFocus so the editor refreshes its focus handling.
    ''' </summary>
    Private Sub Add(ByVal thing As IComponent, ByVal Name As String) Implements ComponentModel.IContainer.Add
        _Saved = False
        MyComponents.Add(thing)
        OnGotFocus(Nothing)
    End Sub

    Private Sub Add(ByVal thing As IComponent) Implements ComponentModel.IContainer.Add
        Me.Add(thing, CType(thing, Windows.Forms.Control).Name)
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' The public entry point for a newly created object. The first object becomes the root on the
    ''' surface, and later ones go into the selected container (or the selected object's parent, or
    ''' else the root) and are centred there.
    ''' </summary>
    Public Sub Add(ByVal Child As Base.Object)
        ' If something is selected it parents the object to it
        Dim Sels() As Object = Tool.PropGrid.SelectedObjects
        Dim Container As Windows.Forms.Control.ControlCollection

        If MyComponents.Count = 0 Then
            FirstComponent = Child
            FirstComponentProperties = FirstComponent.Properties
            _Title = FileName
            Container = BaseParent.Controls
        Else
            ' Rejects a child whose base type has the root's own definition (saved under the
            ' root's name) as an ancestor, or uses it as FindFirstDependentOf sees it (through its
            ' children, say). Nesting it inside itself would recurse when the definition is
            ' instantiated.
            Dim RootName As String = FirstComponent.Properties.Name, ChildType As String = Child.Properties.BaseType
            If Evvono.ComponentModel.BaseTypes.IsSomewhatAncestorOf(RootName, ChildType) OrElse (Instancer.Defs.Contains(RootName) AndAlso Instancer.Defs.Contains(ChildType) AndAlso _
                DefinitionDependenciesSorter.FindFirstDependentOf(New Evvono.Collections.DefinitionDictionary(New Definition() {Instancer.Defs(RootName), Instancer.Defs(ChildType)}), RootName) IsNot Nothing) Then
                Throw New ApplicationException("An object can't be a child of itself")
            End If

            ' A single selected property object decides the container. With several objects or
            ' nothing selected, the new object goes into the root.
            If Sels.Length <> 0 And Sels.Length <= 1 AndAlso Sels(0).GetType.IsSubclassOf(GetType(Base.Object.IClassProperties)) Then
                If DirectCast(Sels(0), Base.Object.IClassProperties).BaseObject.CanBeContainer Then
                    Container = DirectCast(Sels(0), Base.Object.IClassProperties).ControlContainer
                Else
                    Container = CType(DirectCast(Sels(0), Base.Object.IClassProperties).Parent, Base.Object).Properties.ControlContainer
                End If
            Else
                Container = FirstComponent.Properties.ControlContainer
            End If
        End If

        With CType(Child, Windows.Forms.Control)
            ' The child goes in at z-index 0, which puts it in front of its siblings.
            Container.Add(CType(Child, Windows.Forms.Control))
            .Parent.Controls.SetChildIndex(CType(Child, Windows.Forms.Control), 0)
        End With

        Instancer.UniqueName(Child, Child Is FirstComponent)
        If FirstComponent Is Child Then
            ' A root with no name that can hold children fills the surface minus a 10-pixel
            ' margin. Any other root goes to (10, 10) at its current size.
            If FirstComponent.Properties.Name = "" And Child.CanBeContainer Then
                Dim rect As Rectangle = BaseParent.ClientRectangle
                rect.Inflate(-10, -10)
                CType(Child, Windows.Forms.Control).Bounds = rect
            Else
                Child.Properties.BaseControl.Location = New Point(10, 10)
            End If
        Else
            ' Centres the child in its parent. For example, a 300 by 200 parent and a 100 by 40
            ' child give a location of (100, 80).
            Dim objSize As Size = Child.Properties.BaseControl.Size
            Dim parentSize As Size = Child.Properties.BaseControl.Parent.Size
            Child.Properties.BaseControl.Location = New Point((parentSize.Width - objSize.Width) \ 2, _
                                            (parentSize.Height - objSize.Height) \ 2)
        End If

        ' Casting to Control selects the IContainer Add overload, so the object is recorded in the
        ' list without being placed a second time.
        Add(CType(Child, Windows.Forms.Control))
        NotifyFocus(True)
    End Sub

    ''' <summary>
    ''' Only untracks the component. Taking it off its parent control is up to the caller.
    ''' </summary>
    Private Sub Remove(ByVal component As System.ComponentModel.IComponent) Implements System.ComponentModel.IContainer.Remove
        _Saved = False
        MyComponents.Remove(component)
        OnGotFocus(Nothing)
    End Sub

    ''' <summary>
    ''' Untracks the object and, recursively, every designed object inside it. When the object is
    ''' the root, the root references are cleared first, so FileName falls back to its default.
    ''' </summary>
    Public Sub Remove(ByVal Child As Base.Object)
        If FirstComponent Is Child Then
            FirstComponent = Nothing
            FirstComponentProperties = Nothing
        End If
        If Child.CanBeContainer Then
            If Child.Properties.ControlContainer.Count > 0 Then
                Dim Ctrl As Windows.Forms.Control
                For Each Ctrl In Child.Properties.ControlContainer
                    If TypeOf Ctrl Is Base.Object Then Remove(CType(Ctrl, Base.Object))
                Next
            End If
        End If
        Remove(CType(Child, Windows.Forms.Control))
    End Sub
#End Region

    ''' <summary>
    ''' A click on empty workspace clears the selection and makes this the active editor.
    ''' </summary>
    Private Sub OnDialogEditorMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BaseParent.MouseDown, Me.MouseDown
        Evvono.Windows.Forms.ResizeHandles.DeselectAll()
        NotifyFocus(True)
    End Sub

    ''' <summary>
    ''' Ctrl+arrows reach the selected object, which moves or sizes itself. Mono's ContainerControl
    ''' would take them as focus moves, which .NET does for plain arrows only.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Masking with KeyCode removes the modifier bits, and the Control bit is then tested on
        ' the full keyData.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                If (keyData And Keys.Control) = Keys.Control Then Return False
        End Select
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Typing a letter or digit while objects are selected starts editing in the property grid. Chr
    ''' of the key code gives that character, for example Keys.B (66) becomes "B" and Keys.D0 (48)
    ''' becomes "0". The key is sent only if the grid really took focus.
    ''' </summary>
    Public Sub NotifyKeyMessage(ByVal KeyCode As System.Windows.Forms.Keys)
        If Not Tool.PropGrid.Visible Then Exit Sub
        Select Case KeyCode
            Case Keys.A To Keys.Z, Keys.D0 To Keys.D9
                If Tool.PropGrid.SelectedObjects.Length <= 0 Then Exit Sub
                Tool.PropGrid.Focus()
                If Tool.PropGrid.ContainsFocus Then SendKeys.Send(Chr(KeyCode))
        End Select
    End Sub

    ''' <summary>
    ''' On gaining focus, the editor takes over the shared toolbar and property bar and sets the
    ''' toolbar mode from the root: no root, a container root, or a single object.
    ''' </summary>
    Public Overrides Sub NotifyFocus(ByVal HaveFocus As Boolean)

        If HaveFocus Then
            Tool.ToolBar.Enabled = True
            Tool.PropBar.Enabled = True
            Tool.CurrentEditor = Me
            If FirstComponent Is Nothing Then
                Tool.ToolBar.EditorType = DEToolbar.eEditorType.NothingYet
            ElseIf FirstComponent.CanBeContainer Then
                Tool.ToolBar.EditorType = DEToolbar.eEditorType.FrameEditor
            Else
                Tool.ToolBar.EditorType = DEToolbar.eEditorType.LonelyObject
            End If
            ' The selection is global to ResizeHandles. The code walks up from the first handle to
            ' its owning editor, and if that is a different editor the selection is dropped so
            ' this editor never acts on it.
            If Evvono.Windows.Forms.ResizeHandles.All.Length > 0 Then
                Dim ctl As Windows.Forms.Control = Evvono.Windows.Forms.ResizeHandles.All()(0)
                Do Until TypeOf ctl Is Editor Or ctl Is Nothing
                    ctl = ctl.Parent
                Loop
                If ctl IsNot Me Then
                    Evvono.Windows.Forms.ResizeHandles.DeselectAll()
                End If
            End If
        Else
            Tool.ToolBar.Enabled = False
            Tool.PropBar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Delete is allowed even when the root is selected, but copy and cut are not. Save depends on
    ''' the unsaved flag. Actions not listed fall through and return False.
    ''' </summary>
    Public Overrides Function IsCapableOf(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
        Select Case Action
            Case Tool.Action.DeleteObj
                Return Evvono.Windows.Forms.ResizeHandles.CopiableObjects.Length > 0
            Case Tool.Action.CopyObj, Tool.Action.CutObj
                Dim Objs() As Base.Object = Evvono.Windows.Forms.ResizeHandles.CopiableObjects
                If Objs.Length = 0 Then Return False
                Dim o As Base.Object
                For Each o In Objs
                    If o.Properties.IsFirstComponent Then Return False
                Next
                Return True
            Case Tool.Action.PasteObj
                Return (Not Tool.InternalClipboard Is Nothing) _
                    AndAlso (Tool.InternalClipboard.Length > 0)
            Case Tool.Action.Save
                Return Not _Saved
            Case Tool.Action.SaveAs, Tool.Action.Print, Tool.Action.PrintPreview
                Return False
        End Select
    End Function

#Region " Actions "
    Public Overrides Function DoAction(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
        ' This flag avoids the dialog asking whether you want to delete FC when a copy/paste is involved
        Static IsCopying As Boolean = False

        Select Case Action
            Case Tool.Action.DeleteObj
                Dim Objs() As Base.Object = Evvono.Windows.Forms.ResizeHandles.CopiableObjects
                If Objs.Length <= 0 Then Exit Function
                ' Deleting the root resets the session, so the user is asked first unless the
                ' delete comes from a cut.
                If Array.IndexOf(Objs, FirstComponent) >= 0 Then
                    If Not IsCopying Then
                        If Evvono.Windows.Forms.MessageBox.Show( _
                            "Are you sure you want to delete the base object of the current editing session?" & vbCrLf & _
                            "This will reset this editor and you will lose any unsaved changes", _
                            "Delete base object", Evvono.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxIcon.Question, Nothing, 0) = Evvono.Windows.Forms.DialogResult.No _
                            Then Exit Function

                    End If
                End If
                Evvono.Windows.Forms.ResizeHandles.DeselectAll()

                Dim obj As Base.Object
                For Each obj In Objs
                    ' The root lives directly on the surface control. Other objects are taken out
                    ' of their parent's designed container before Remove untracks them.
                    If obj.Properties.IsFirstComponent Then
                        obj.Properties.Parent.Controls.Remove(obj.Properties.BaseControl)
                    Else
                        DirectCast(obj.Properties.Parent, Base.Object). _
                        Properties.ControlContainer.Remove(obj.Properties.BaseControl)
                    End If
                    Remove(obj)
                Next


            ' Each copiable object is stored as a Definition tree with its children, on the
            ' clipboard that Tool shares across editors. A cut then deletes the originals, with
            ' the confirmation suppressed.
            Case Tool.Action.CutObj, Tool.Action.CopyObj
                Dim Copies As ArrayList = New ArrayList
                Dim obj As Base.Object
                Dim Def As Definition
                For Each obj In Evvono.Windows.Forms.ResizeHandles.CopiableObjects
                    Def = New Definition
                    Def.Name = obj.Properties.Name
                    Def.Base = Evvono.ComponentModel.BaseTypes.Type2BaseType(obj)
                    Def.Type = obj.Properties.BaseType
                    Def.Properties = New Evvono.Collections.PropertyValueDictionary( _
                        Instancer.GetPropertiesValues(obj.Properties, False))
                    AddChildren(Def.Children, obj)
                    Copies.Add(Def)
                Next
                Tool.InternalClipboard = Copies.ToArray
                InvokeCapabilitiesChanged()
                IsCopying = True
                If Action = Tool.Action.CutObj Then DoAction(Tool.Action.DeleteObj)
                IsCopying = False

            Case Tool.Action.PasteObj
                Dim Pasted As New ArrayList
                Dim Def As Definition
                Dim obj, sel As Base.Object
                For Each Def In Tool.InternalClipboard
                    ' Stops at the first type that cannot be created. Objects pasted before it
                    ' stay in place, but the selection is not updated.
                    obj = Instancer.GetNew(Def.Type)
                    If obj Is Nothing Then Exit Function

                    ' Each object stays hidden while it is placed, filled from its definition,
                    ' renamed to avoid clashes and has its children registered. It becomes visible
                    ' only once it is complete.
                    obj.Properties.BaseControl.Visible = False
                    Add(obj)
                    Instancer.InitObject(obj, Def, False, False)
                    Instancer.UniqueName(obj, False)
                    If obj.CanBeContainer Then AddRecursive(obj)
                    obj.Properties.BaseControl.Visible = True

                    Pasted.Add(obj)
                Next

                ' The pasted objects replace the previous selection, so they can be moved straight
                ' away.
                Evvono.Windows.Forms.ResizeHandles.DeselectAll()
                For Each sel In Pasted
                    Evvono.Windows.Forms.ResizeHandles.SelectObject(sel, True)
                Next

            Case Tool.Action.Save
                Save()
                ' Save reports success as the resulting saved state. Every other action returns
                ' the default False.
                Return _Saved
            Case Else
                Exit Function
        End Select
    End Function

    Public Overrides ReadOnly Property Saved() As Boolean
        Get
            Return _Saved
        End Get
    End Property
#End Region

#Region "Basic initialization of the form "

    ' Parent.Size is ready only at this time.
    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        MyBase.OnParentChanged(e)
        If Not Me.Parent Is Nothing Then
            ' Fills the parent's client area less a few pixels, then anchors on all sides so it
            ' keeps resizing with the parent.
            Me.Size = New System.Drawing.Size(Me.Parent.ClientSize.Width - 5, Me.Parent.ClientSize.Height - 6)
            Me.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End If
    End Sub
#End Region

#Region " Loading / Saving / New "
    Friend Sub SetUnsaved()
        _Saved = False
    End Sub
#End Region

#Region " IAdditionalMenu "
    Public Overrides ReadOnly Property AdditionalMenu() As Evvono.Windows.Forms.MenuCommand
        Get
            Return FormatMenu
        End Get
    End Property

    ''' <summary>
    ''' The selection as designed objects, in handle order. The first one is the reference for
    ''' aligning and sizing. It returns Nothing, not an empty array, when nothing is selected or any
    ''' selected object is inherited, and callers read Nothing as no usable selection.
    ''' </summary>
    Private Function FormattableObjects() As Base.Object()
        If (Evvono.Windows.Forms.ResizeHandles.All.Length = 0) Then Return Nothing
        Dim Objs As New ArrayList
        Dim Ctrl As Evvono.Windows.Forms.ResizeHandles
        For Each Ctrl In Evvono.Windows.Forms.ResizeHandles.All
            If Ctrl.CurrentAnchoredObject.Properties.Inherited Then Return Nothing
            Objs.Add(Ctrl.CurrentAnchoredObject)
        Next
        Return CType(Objs.ToArray(GetType(Base.Object)), Base.Object())
    End Function
#End Region

    ''' <summary>
    ''' Overridden with an empty body, so invalidation notifications do nothing in this editor.
    ''' </summary>
    Protected Overrides Sub NotifyInvalidate(ByVal invalidatedArea As System.Drawing.Rectangle)
    End Sub

End Class
End Namespace
