''' <summary>
''' Maps integer legacy font codes to UnicodeWithType over the Hashtable of DictionaryBase.
''' </summary>
Public Class FontDictionary
    Inherits DictionaryBase
    ''' <summary>
    ''' Stores the Integer key boxed as Int32, the same form that Contains, Remove and Item use, so
    ''' any of them finds a code added here when given an equal Integer value.
    ''' </summary>
    Public Sub Add(ByVal key As Integer, ByVal value As UnicodeWithType)
        ' The underlying Hashtable throws on a duplicate key, so each font code may appear only
        ' once.
        Dictionary.Add(key, value)
    End Sub

    ''' <summary>
    ''' Example: after Add(&amp;H41, v), Contains(65) is True because &amp;H41 and 65 box to equal
    ''' Int32 keys, while Contains(&amp;H42) is False.
    ''' </summary>
    Public Function Contains(ByVal key As Integer) As Boolean
        Return Dictionary.Contains(key)
    End Function
    ''' <summary>
    ''' Returns the Hashtable's own key collection, so later Add and Remove calls show through it,
    ''' and its enumeration order is not defined by Hashtable.
    ''' </summary>
    Public ReadOnly Property Keys() As ICollection
        Get
            Return Dictionary.Keys
        End Get
    End Property
    ''' <summary>
    ''' Removing a code that is not present does nothing rather than throwing, since
    ''' Hashtable.Remove ignores missing keys.
    ''' </summary>
    Public Sub Remove(ByVal key As Integer)
        Dictionary.Remove(key)
    End Sub
    ''' <summary>
    ''' Like Keys, this is the Hashtable's live value collection, in no defined order.
    ''' </summary>
    Public ReadOnly Property Values() As ICollection
        Get
            Return Dictionary.Values
        End Get
    End Property
    Default Public Property Item(ByVal key As Integer) As UnicodeWithType
        Get
            ' A missing key yields Nothing. Engine.getUnicode checks Contains first for this
            ' reason.
            Return CType(Dictionary(key), UnicodeWithType)
        End Get
        Set(ByVal Value As UnicodeWithType)
            ' Unlike Add, assigning through the indexer never throws on a duplicate: it replaces
            ' the value for an existing code, or adds the code if it is absent.
            Dictionary(key) = Value
        End Set
    End Property
    Protected Sub OnInsert(ByVal key As Integer, ByVal value As UnicodeWithType)
        If key.GetType IsNot System.Type.GetType("System.Int32") Then
            Throw New ArgumentException( _
                "Key must be of type integer.", "key")
        End If
        ' Codes below &H20 are rejected. This matches Engine.getUnicode, which returns such codes
        ' unchanged without a lookup.
        Select Case key
            ' Example: key &H1F throws here, while &H20 falls through to Case Else and is
            ' accepted.
            Case Is < &H20
                Throw New ArgumentException( _
                "Key must be more than 0020(HEX).", "Lowest Boundery: key")
            Case Else
        End Select
        If value.GetType IsNot System.Type.GetType("ConversionAssembly.UnicodeWithType") Then
            Throw New ArgumentException( _
                "Value must be of type UnicodeWithType.", "Value")
        End If
    End Sub
    ''' <summary>
    ''' Applies the same &amp;H20 lower bound as OnInsert to the code being removed, and does not
    ''' check the value.
    ''' </summary>
    Protected Sub OnRemove( _
        ByVal key As Integer, _
        ByVal value As UnicodeWithType)

        If key.GetType IsNot System.Type.GetType("System.int32") Then
            Throw New ArgumentException( _
                "Key must be of type integer.", "key")
        End If
        Select Case key
            Case Is < &H20
                Throw New ArgumentException( _
                    "Key must be more than 0020(HEX).", _
                    "Lowest Boundery: key")
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Checks the key bound and the type of newValue only, and never examines oldValue.
    ''' </summary>
    Protected Sub OnSet( _
        ByVal key As Integer, _
        ByVal oldValue As Object, _
        ByVal newValue As UnicodeWithType)


        If key.GetType IsNot System.Type.GetType("System.Int32") Then
            Throw New ArgumentException( _
                "Key must be of type integer.", "key")
        End If
        Select Case key
            Case Is < &H20
                Throw New ArgumentException( _
                    "Key must be more than 0020(HEX).", _
                    "key")
            Case Else
        End Select
        If newValue.GetType IsNot System.Type.GetType("ConversionAssembly.UnicodeWithType") Then
            Throw New ArgumentException( _
                "newValue must be of type UnicodeWithType.", _
                "newValue")
        End If
    End Sub
    Protected Sub OnValidate( _
        ByVal key As Integer, _
        ByVal value As UnicodeWithType)

        If key.GetType IsNot System.Type.GetType("System.Int32") Then
            Throw New ArgumentException( _
                "key must be of type integer.", "key")
        End If
        Select Case key
            Case Is > &H20
                Throw New ArgumentException( _
                    "Key must be no more than 0020(HEX).", "key")
            Case Else
        End Select
        If value.GetType IsNot System.Type.GetType("ConversionAssembly.UnicodeWithType") Then
            Throw New ArgumentException( _
                "newValue must be of type UnicodeWithType.", _
                "newValue")
        End If
    End Sub

End Class
