' Part of the els4F form: a one-shot timer closes this form and then loginF, a drag-over handler
' on tv1 decides which drop effect a target node allows, and a find request from tv1 is handed to
' Find_tv. The drag decision reads fields of the target node's name and the dragged path through
' tvlv_SplitX. It starts from Move and narrows to None by node type. Some unexpanded nodes are
' expanded along the way. Any runtime error during the check ends in None.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports vb = Microsoft.VisualBasic

Partial Friend Class els4F
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The timer disables itself before anything else, so the tick runs once; this form is unloaded
    ''' before loginF.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick


        'DAMIT ENDEN UNLOAD VON MODULES MIT MODALFORM MÖGLICH WIRD!
        '-------------------------------------------------------
        'INCLUSIVE ANHÄNGENDER MODULE UNLOADEN 
        UnloadTimer.Enabled = False
        '-------------------------------------------------------
        'ALLE GELADENEN FORMS SCHLIESSEN
        '-------------------------------------------------------
        Me.Unload()
        loginF.Unload()

    End Sub

    Private Sub tv1_xDragOver(ByVal xNode As System.Windows.Forms.TreeNode, ByVal xData As System.Windows.Forms.DataObject, ByRef Effect As System.Windows.Forms.DragDropEffects, ByRef DoHighLight As Boolean) Handles tv1.xDragOver

        'Test drag over tv1 during drag operation from view

        '-------------------
        On Error GoTo L2
        '-------------------

        Dim mEffect As DragDropEffects = DragDropEffects.Move
        ' True when field 0 of the dragged path is "tvlv-trspndr"; only the transponder target
        ' case below reads it.
        Dim SourceIsTable As Boolean

        '-----------------------------------------------
        'NUR ETWAS MIT ORDNERSTRUCHTUR AKZEPTIEREN
        '-----------------------------------------------
        Dim xAPath As String = xData.GetFileDropList().Item(0)


        ' An empty path leaves without writing Effect, so the caller's value stands.
        If xAPath = "" Then Exit Sub

        SourceIsTable = tvlv_SplitX(xAPath, 0) = "tvlv-trspndr"

        ' Errors while writing the debug text into status panels 4 and 5 are ignored.
        If DO_DEBUGMODE Then
            On Error Resume Next

            sb2.Items(4).Text = " " & xNode.Name & " "
            sb2.Items(5).Text = " " & xAPath & " "
            On Error GoTo 0
        End If

        'SOURCE AND TARGET SAME DIRECTORY?
        If InStr(1, xAPath, xNode.Name, CompareMethod.Text) = 1 Then
            mEffect = DragDropEffects.None
        Else


            Select Case tvlv_SplitX(xNode.Name, 0)

                Case "tvlv-root"
                    mEffect = DragDropEffects.None
                    DoHighLight = False

                Case "tvlv-geraet"

                    Select Case tvlv_SplitX(xNode.Name, 1)

                        ' HX and MX targets with an empty field 2 are expanded and refuse the
                        ' drop; otherwise Move stays.
                        Case "HX"
                            '------------
                            If tvlv_SplitX(xNode.Name, 2) = "" Then
                                'ELS4FCT
                                NodeExpand(xNode)
                                mEffect = DragDropEffects.None
                            End If
                            '------------

                        Case "MX"
                            '------------
                            If tvlv_SplitX(xNode.Name, 2) = "" Then
                                'ELS4FCT
                                NodeExpand(xNode)
                                mEffect = DragDropEffects.None
                            End If
                            '------------
                        Case "X0"


                        Case "X1"

                        Case Else
                            ' Only the bare "tvlv-geraet" node is expanded; every other unlisted
                            ' code refuses the drop.
                            If xNode.Name = "tvlv-geraet" Then
                                'EX X-SUBS holen
                                'ELS4FCT
                                NodeExpand(xNode)
                            End If

                            mEffect = DragDropEffects.None

                    End Select


                Case "tvlv-area"

                    If tvlv_SplitX(xNode.Name, 2) = "" Then
                        'ELS4FCT
                        NodeExpand(xNode)
                        mEffect = DragDropEffects.None
                    End If

                Case "tvlv-gruppe"
                    ' With USE_AREA_ZUO set, groups never accept; otherwise only a group with an
                    ' empty field 1 is expanded and refused.
                    If USE_AREA_ZUO Then

                        mEffect = DragDropEffects.None
                    Else
                        If tvlv_SplitX(xNode.Name, 1) = "" Then
                            'ELS4FCT
                            NodeExpand(xNode)
                            mEffect = DragDropEffects.None
                        End If
                    End If

                Case "tvlv-trspndr"
                    ' A transponder target accepts only a dragged transponder.
                    If Not SourceIsTable Then mEffect = DragDropEffects.None

                Case Else
                    mEffect = DragDropEffects.None
            End Select
        End If


' Single exit that hands the result back; L2 forces None and resumes here.
L1:
        Effect = mEffect

        Exit Sub

L2:
        mEffect = DragDropEffects.None
        Resume L1

    End Sub


    Private Sub tv1_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles tv1.xStartFind


        '------------------------------
        'SUCHE IM BAUM STARTEN
        '------------------------------
        Find_tv(Me, f0, tv1, FindNext)

        ' Reports back to tv1 through the ByRef flag that the search was started.
        findlvF_loaded = True


    End Sub

End Class
