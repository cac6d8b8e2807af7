Imports System.Windows
Imports CommonLib
Imports [Global]

''' <summary>
''' Shared fixed strings: PrefixWebCloud equals the prefix of ftpcom.FileName, and Alfabet, Tree and
''' Block are the View values written for ViewWebCloud 0, 1 and 2.
''' </summary>
Public Class Words

    Public Shared ReadOnly Property PrefixWebCloud() As String
        Get
            Return "acw_"
        End Get
    End Property

    Public Shared ReadOnly Property Tree() As String
        Get
            Return "Tree"
        End Get
    End Property
    Public Shared ReadOnly Property Alfabet() As String
        Get
            Return "Alfabet"
        End Get
    End Property
    Public Shared ReadOnly Property Block() As String
        Get
            Return "Block"
        End Get
    End Property
    ''' <summary>
    ''' Phone, Mail and Speak equal, ignoring case, the CALLTO:, MAILTO: and SPEAK: prefixes tested
    ''' in EvaluateUrlString.
    ''' </summary>
    Public Shared ReadOnly Property Phone() As String
        Get
            Return "CallTo"

        End Get
    End Property

    Public Shared ReadOnly Property Mail() As String
        Get
            Return "MailTo"
        End Get
    End Property
    Public Shared ReadOnly Property Speak() As String
        Get
            Return "Speak"
        End Get
    End Property


End Class
