Imports System.ComponentModel

Namespace ComponentModel
    Public Class EnumCategoryAttribute
        Inherits CategoryAttribute

        ''' <summary>
        ''' Indexed by eCategories, so the order must match the enum. Add a new category to both
        ''' lists at the same position. No category is named like a property ("Text"): Mono's grid
        ''' looks a category up among the property names and loses both when they are alike.
        ''' </summary>
        Public Shared ReadOnly Categories As String() = New String() {
        "Text Settings",
        "Global Settings",
        "Appearance",
        "Design",
        "Layout",
        "Behavior",
        "Embedded Object",
        "Symmetry",
        "Borders",
        "Visual",
        "Appearance",
        "Behavior",
        "Data",
        "Additional",
        "Misc",
        "Multimedia",
        "Language",
        "Data Source",
        "Data",
        "Contents",
        "Scrolling",
        "Scroll Bars",
        "General"}

        Enum eCategories
            Text = 0
            [Global] = 1
            Appearance = 2
            Design = 3
            Layout = 4
            Behavior = 5
            Embedded = 6
            Symmetry = 7
            Borders = 8
            Visual = 9
            Appearence = 10
            Behaviour = 11
            apData = 12
            Additional = 13
            Misc = 14
            Multimedia = 15
            Lang = 16
            DataSource = 17
            Data = 18
            Contents = 19
            Scrolling = 20
            ScrollBars = 21
            General = 22
        End Enum

        Sub New(ByVal Category As eCategories)
            ' The enum value selects the text by position; for example, Layout = 4 gives "Layout".
            MyBase.New(Categories(Category))
        End Sub

    End Class
End Namespace

Namespace ComponentModel
    <AttributeUsageAttribute(AttributeTargets.Property, Inherited:=False, AllowMultiple:=False)>
    Public Class DisplayNameAttribute
        Inherits Attribute

        Private m_Value As String

        Public Sub New(ByVal DisplayName As String)
            m_Value = DisplayName
        End Sub

        Public Property DisplayName() As String
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                m_Value = value
            End Set
        End Property

    End Class
End Namespace
