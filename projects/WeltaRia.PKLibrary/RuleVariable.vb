''' <summary>
''' Holds a rule variable whose name, type, string value and rule section are fixed at construction
''' and exposed only through read-only properties. The four-argument constructor sets Question and
''' QuestionGroup to String.Empty, while the six-argument one takes them from the caller. The group
''' comes before the question in that constructor's parameters, the opposite of the order the
''' properties are declared in, so swapping those two arguments puts the values in the wrong
''' properties.
''' </summary>
Public Class RuleVariable
    Private m_sName As String
    Private m_eType As RuleVariableTypes
    Private m_sValue As String
    Private m_eSect As RuleSections
    Private m_sQ As String
    Private m_sQG As String

    Public ReadOnly Property Name() As String
        Get
            Return m_sName
        End Get
    End Property
    Public ReadOnly Property Type() As RuleVariableTypes
        Get
            Return m_eType
        End Get
    End Property
    Public ReadOnly Property Value() As String
        Get
            Return m_sValue
        End Get
    End Property
    Public ReadOnly Property RuleSection() As RuleSections
        Get
            Return m_eSect
        End Get
    End Property
    Public ReadOnly Property Question() As String
        Get
            Return m_sQ
        End Get
    End Property
    Public ReadOnly Property QuestionGroup() As String
        Get
            Return m_sQG
        End Get
    End Property

    Public Sub New(ByVal sName As String, ByVal eType As RuleVariableTypes, ByVal sValue As String, ByVal eRuleSection As RuleSections)
        m_sName = sName
        m_eType = eType
        m_sValue = sValue
        m_eSect = eRuleSection
        m_sQ = String.Empty
        m_sQG = String.Empty
    End Sub
    Public Sub New(ByVal sName As String, ByVal eType As RuleVariableTypes, ByVal sValue As String, ByVal eRuleSection As RuleSections, ByVal sQG As String, ByVal sQ As String)
        m_sName = sName
        m_eType = eType
        m_sValue = sValue
        m_eSect = eRuleSection
        m_sQ = sQ
        m_sQG = sQG
    End Sub

End Class
