''' <summary>
''' Represents a tweak which can be turned on or off.
''' </summary>
Public Class BooleanSetting
    Implements Interfaces.IBooleanTweaker
    Public Sub New(ByVal key As String)
        Me.key = key
    End Sub
    Public Sub New(ByVal title As String, ByVal key As String, ByVal defaultValue As Boolean)
        Me.New(key, defaultValue)
        m_title = title
    End Sub
    Public Sub New(ByVal key As String, ByVal defaultValue As Boolean)
        Me.New(key)
        Me.defaultValue = defaultValue
    End Sub
    ''' <summary>
    ''' The four constructors chain down to New(key), so each one stores the key, and the longer
    ''' ones add the default, the title and the description in turn.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal key As String, ByVal description As String, ByVal defaultValue As Boolean)
        Me.New(title, key, defaultValue)
        m_description = description
    End Sub

    Private key As String
    Private m_title As String
    Private m_description As String
    ''' <summary>
    ''' True stays the default unless a constructor sets one, so a tweak made with New(key) reads as
    ''' on when nothing is stored.
    ''' </summary>
    Private defaultValue As Boolean = True

    ''' <summary>
    ''' Represents explainer of this tweak
    ''' </summary>
    Public ReadOnly Property Description() As String Implements Interfaces.IBooleanTweaker.Description
        Get
            Return m_description
        End Get
    End Property
    ''' <summary>
    ''' Represents diplay name of this tweak
    ''' </summary>
    Public ReadOnly Property Title() As String Implements Interfaces.IBooleanTweaker.Name
        Get
            Return m_title
        End Get
    End Property
    Public Property Value() As Boolean Implements Interfaces.IBooleanTweaker.Value
        Get
            ' Reads go through RegistrySettings' shared cache, so instances with the same key see
            ' one value; before RegistrySettings.Open the read fails inside GetValue and returns
            ' defaultValue.
            Return RegistrySettings.GetValue(Of Boolean)(key, defaultValue)
        End Get
        Set(ByVal value As Boolean)
            ' The cache is updated before the registry write, so after a failed write the getter
            ' still returns the new value for the rest of the run.
            RegistrySettings.SetValue(Of Boolean)(key, value)
        End Set
    End Property

    Public Shared Function [Get](ByVal key As String, ByVal defaultValue As Boolean) As Boolean
        Return RegistrySettings.GetValue(Of Boolean)(key, defaultValue)
    End Function
    Public Shared Function [Get](ByVal key As String) As Boolean
        Return BooleanSetting.Get(key, True)
    End Function

End Class
