' Stand-in for System.Speech.Recognition.SrgsGrammar: a grammar document made of rules holding lists of alternative words.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Namespace System.Speech.Recognition.SrgsGrammar

    Public MustInherit Class SrgsElement
        Friend MustOverride Sub CollectWords(words As ICollection(Of String))
    End Class

    Public Class SrgsItem
        Inherits SrgsElement
        Public Property Text As String
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Friend Overrides Sub CollectWords(words As ICollection(Of String))
            ' The whole text becomes one entry, and input is matched one word at a time, so a
            ' multi-word item never matches here, unlike with the library.
            words.Add(Text)
        End Sub
    End Class

    ''' <summary>A choice of one of the given words.</summary>
    Public Class SrgsOneOf
        Inherits SrgsElement
        Public ReadOnly Property Items As New List(Of SrgsItem)
        Public Sub New(ParamArray alternateItems As String())
            For Each w As String In alternateItems
                Items.Add(New SrgsItem(w))
            Next
        End Sub
        Friend Overrides Sub CollectWords(words As ICollection(Of String))
            For Each i As SrgsItem In Items
                i.CollectWords(words)
            Next
        End Sub
    End Class

    Public Class SrgsRule
        Public Property Id As String
        Public ReadOnly Property Elements As New List(Of SrgsElement)
        Public Sub New(id As String)
            Me.Id = id
        End Sub
        Public Sub Add(element As SrgsElement)
            Elements.Add(element)
        End Sub
        Friend Sub CollectWords(words As ICollection(Of String))
            For Each e As SrgsElement In Elements
                e.CollectWords(words)
            Next
        End Sub
    End Class

    Public Class SrgsRulesCollection
        Inherits Collection(Of SrgsRule)
    End Class

    Public Class SrgsDocument
        Public ReadOnly Property Rules As New SrgsRulesCollection()
        Public Property Root As SrgsRule
    End Class

End Namespace
