' Orders definitions so each name comes after those it depends on: its type, its children's types
' and the children themselves, and embedded property values. GetSortedDefs seeds the module-level
' resolved list with base type names and runs a depth-first walk from each definition through the
' two ResolveDependencies overloads, which share the unresolved and resolved fields. It then
' strips the seeds and returns the rest. FindFirstDependentOf stands apart from that walk: it
' searches a dictionary for the first definition, child or embedded property that uses a given
' name, and returns a dotted path to it.
Imports Evvono.ComponentModel.BaseTypes

Namespace DLG
Public Module DefinitionDependenciesSorter

    ''' <summary>
    ''' Shared by the recursive ResolveDependencies overloads and reset on each GetSortedDefs call;
    ''' unresolved is the caller's dictionary and is only used to look definitions up by name.
    ''' </summary>
    Private unresolved As Evvono.Collections.DefinitionDictionary
    ''' <summary>
    ''' Output list in dependency order; a name is added only after everything it depends on, and
    ''' Contains on this list doubles as the visited check.
    ''' </summary>
    Private resolved As Specialized.StringCollection

    Public Function GetSortedDefs(ByVal def As Evvono.Collections.DefinitionDictionary) As Specialized.StringCollection
        resolved = New Specialized.StringCollection
        unresolved = def
        Dim bt As Evvono.ComponentModel.BaseTypes.eBaseTypes
        Dim d, f As String
        ' Every base type name except Invalid_Type and the Begin_ entries is seeded as already
        ' resolved, so the walk stops at built-in types instead of looking them up.
        For Each d In [Enum].GetNames(GetType(Evvono.ComponentModel.BaseTypes.eBaseTypes))
            bt = [Enum].Parse(GetType(Evvono.ComponentModel.BaseTypes.eBaseTypes), d)
            Select Case bt
                Case _
                Evvono.ComponentModel.BaseTypes.eBaseTypes.Invalid_Type, _
                Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_ContainerObjects, _
                Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_ChildObjects, _
                Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_EmbeddedOnlyObjects, _
                Evvono.ComponentModel.BaseTypes.eBaseTypes.Begin_EndHere
                    'do nothing

                Case Else
                    resolved.Add(BaseType2String(bt))
            End Select
        Next

        Dim SeedCount As Integer = resolved.Count

        For Each f In def.DefinitionNames
            ResolveDependencies(f)
        Next

        Dim i As Int32
        ' Seeds were added first and later names are only appended, so removing the first
        ' SeedCount entries leaves just the definitions. Example: with 10 seeds and definitions
        ' basebtn and button of type basebtn, resolved ends as the 10 seeds, basebtn, button, and
        ' the result is basebtn, button.
        For i = 0 To SeedCount - 1
            resolved.RemoveAt(0)
        Next
        Return resolved
    End Function


    ''' <summary>
    ''' Finds the first other definition that uses defname through its type, a child's type or an
    ''' embedded property, at any depth of children. It returns a dotted path such as "def.child",
    ''' or Nothing if there is none.
    ''' </summary>
    Public Function FindFirstDependentOf(ByVal def As Evvono.Collections.DefinitionDictionary, ByVal defname As String) As String
        If def Is Nothing Then Return Nothing
        ' Returns Nothing when defname is not a known definition in Instancer.Defs, even if def
        ' holds it.
        If Not Instancer.Defs.Contains(defname) Then Return Nothing
        Dim s As String
        For Each s In def.DefinitionNames
            ' A definition never counts as its own dependent; names are compared
            ' case-insensitively.
            If defname.ToLower = s.ToLower Then Continue For
            If IsSomewhatAncestorOf(defname, s) Then Return s

            If def(s).Children IsNot Nothing Then
                Dim ch As DictionaryEntry

                For Each ch In def(s).Children
                    If IsSomewhatAncestorOf(defname, DirectCast(ch.Value, Definition).Type) Then
                        Return s & "." & DirectCast(ch.Value, Definition).Name
                    Else
                        ' Wrapping the single child in a new dictionary lets the same search
                        ' descend into its children, building paths such as form.panel.button.
                        Dim rs As String = FindFirstDependentOf(New Evvono.Collections.DefinitionDictionary(New Definition() {DirectCast(ch.Value, Definition)}), defname)
                        If Not rs Is Nothing Then Return s & "." & rs
                    End If
                Next ch
            End If
            If def(s).Properties IsNot Nothing Then
                Dim p As DictionaryEntry
                For Each p In def(s).Properties
                    Dim v As Evvono.ComponentModel.PropertyValue = DirectCast(p.Value, Evvono.ComponentModel.PropertyValue)
                    ' For an embedded property the value's string form is the referenced name, and
                    ' the returned path ends in the property name.
                    If GetType(DLG.Embedded.IEmbedded).IsAssignableFrom(v.Type) AndAlso v.Value IsNot Nothing AndAlso IsSomewhatAncestorOf(defname, v.Value.ToString) Then Return s & "." & v.Name
                Next
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves the type first, then each child's type and the child itself, then embedded property
    ''' values; the string overload adds this definition's own name afterwards.
    ''' </summary>
    Private Sub ResolveDependencies(ByVal d As Definition)
        ' first: type
        If Not resolved.Contains(d.Type.ToLower) Then ResolveDependencies(d.Type)

        ' then: children
        If d.Children IsNot Nothing Then

            ' dependencies are:
            '   type
            ' child types and children
            ' embedded 'child-types' (just added for safety, no really needed)

            Dim ch As DictionaryEntry
            Dim c As Definition
            For Each ch In d.Children
                c = DirectCast(ch.Value, Definition)

                If Not resolved.Contains(c.Type.ToLower) Then ResolveDependencies(c.Type)
                ResolveDependencies(c)
            Next

            ' and properties
            ' here only embedded
            Dim pr As DictionaryEntry
            Dim p As Evvono.ComponentModel.PropertyValue
            ' Embedded properties are only visited when the definition has children, since this
            ' loop sits inside that check.
            For Each pr In d.Properties
                p = DirectCast(pr.Value, Evvono.ComponentModel.PropertyValue)
                If GetType(DLG.Embedded.IEmbedded).IsAssignableFrom(p.Type) AndAlso Not p.Value Is Nothing Then
                    If Not resolved.Contains(p.Value.ToString) Then ResolveDependencies(p.Value.ToString)
                End If
            Next
        End If
    End Sub

    Private Sub ResolveDependencies(ByVal defname As String)
        ' Names with no definition in unresolved, such as the seeded base types, are skipped and
        ' never added.
        If defname Is Nothing Then Exit Sub
        Dim d As Definition = unresolved(defname)
        If d Is Nothing Then Exit Sub

        ResolveDependencies(d)

        ' Added only after its dependencies, in lowercase and at most once, even when several
        ' definitions lead here.
        If Not resolved.Contains(defname.ToLower) Then resolved.Add(defname.ToLower)
    End Sub

End Module
End Namespace
