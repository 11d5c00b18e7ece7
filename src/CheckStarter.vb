' Runs the checking and naming visitors over one selected element of the model. Each run first
' fills the shared CollectVisitor singleton by walking the whole host, then dispatches the
' visitors through accepting, and finally drops the singleton so the next run rebuilds it.
' checkSelected applies the name generator, model checks and Java checks in that order, each only
' when its option is on. autoNameSelected runs only the name generator.
Imports StarUML

Public Class CheckStarter
    Dim shost As StarUMLCheckerHost

    Public Sub New(ByVal sh As StarUMLCheckerHost)
        shost = sh
    End Sub

    Private Sub init()
        Dim coll As CollectVisitor = CollectVisitor.Instance
        ' The collector walks the whole host rather than only the selection, so type lookups made
        ' by the later visitors see every classifier.
        shost.accept(coll)
    End Sub

    Private Sub ending()
        ' The singleton is discarded so that model changes made in between are picked up on the
        ' next run.
        CollectVisitor.DeleteInstance()
    End Sub

    ''' <summary>
    ''' kind chooses which element of m is visited; a value matching no case visits nothing.
    ''' </summary>
    Private Sub accepting(ByVal visitor As StarUMLVisitor, ByVal m As IModel, ByVal kind As Integer)
        Select Case kind
            Case Selected.sPackage
                shost.acceptPackage(visitor, m)
            Case Selected.sClass
                shost.acceptClass(visitor, m)
            Case Selected.sInterface
                shost.acceptInterface(visitor, m)
            Case Selected.sException
                shost.acceptException(visitor, m)
            Case Selected.sEnumeration
                shost.acceptEnumeration(visitor, m)
            Case Selected.sAssociation
                shost.acceptAssociation(visitor, m)
        End Select
    End Sub

    Public Sub checkSelected(ByVal m As IModel, ByVal kind As Integer)
        init()
        'If checks options set...
        'Call visitor.
        If (ReadOptions.NameGeneratorOn) Then
            ' The model changer runs first so that the check visitors see the generated names and
            ' default types. A new instance each time gives it an empty visited-GUID set.
            Dim cmv As ChangeModelVisitor = New ChangeModelVisitor
            accepting(cmv, m, kind)
        End If

        If (ReadOptions.ModelOn()) Then
            Dim mv As ModelVisitor = New ModelVisitor
            accepting(mv, m, kind)
        End If

        If (ReadOptions.JavaOn) Then
            Dim jv As JavaVisitor = New JavaVisitor
            accepting(jv, m, kind)
        End If

        ending()
    End Sub

    Public Sub autoNameSelected(ByVal m As IModel, ByVal kind As Integer)
        init()
        Dim cmv As ChangeModelVisitor = New ChangeModelVisitor
        accepting(cmv, m, kind)
        ending()
    End Sub


End Class
