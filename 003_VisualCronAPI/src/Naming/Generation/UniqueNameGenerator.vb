' Holds three names, a base name and two further ones, filled by fluent setters that return the
' same instance for chaining. The setters either copy one name into all three or keep the base
' name and give the other two a random GUID suffix.
Imports VisualCron

Namespace Naming.Generation
    <Serializable>
    Friend Class UniqueNameGenerator
        Public ReadOnly Property GetBaseName As String
            Get
                Return ID
            End Get
        End Property
        Public ReadOnly Property GetSecondaryName As String
            Get
                Return Caption
            End Get
        End Property
        Public ReadOnly Property GetTertiaryName As String
            Get
                Return Text
            End Get
        End Property
        Public Function SetAllNames(ByVal name As String) As UniqueNameGenerator
            ID = name
            Caption = name
            Text = name

            Return Me
        End Function
        ''' <summary>
        ''' Caption and Text each get their own NewGuid after a decoded separator, so they differ
        ''' from each other and from any earlier call, while ID keeps the name unchanged.
        ''' </summary>
        Public Function SetUniqueNames(ByVal name As String) As UniqueNameGenerator
            ID = name
            Me.Caption = name & StringDecoder.v("fAA=") & System.Guid.NewGuid().ToString()
            Me.Text = name & StringDecoder.v("fAA=") & System.Guid.NewGuid().ToString()

            Return Me
        End Function

        Private ID As String
        Private Text As String
        Private Caption As String
    End Class
End Namespace
