' Builds a copy of a DetectionCollection by creating a fresh instance and filling each of its
' lists with the source lists' elements. The copy is shallow: the lists are new, but element
' objects of reference type are shared with the source. Where the source list may be Nothing, the
' copy keeps that Nothing instead of filling a list. Two small holder classes pair an integer
' IndexBase with a list: one holds integers, the other holds lists of those holders, giving a
' two-level grouping.
Option Explicit On
Option Strict On
Imports HelixPile.ModPathLoss
Imports DeepEx
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Persistent
Imports DevExpress.XtraEditors.Filtering
Imports System.CodeDom.Compiler
Imports System.Text.Json
Imports System.Runtime.Serialization.Formatters.Binary
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.Repository
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports System.Security.Cryptography
Imports DevExpress.Utils.Text
Imports DevExpress.CodeParser
Imports DevExpress.Diagram.Core.Layout.Native
Imports DevExpress.Utils.Frames
Imports DevExpress.Office.Utils.RandomNumberGenerator
Imports DevExpress.Diagram.Core.RoutingV2
Imports DevExpress.Office
Imports DevExpress.Utils
Imports DevExpress.Utils.Extensions
Imports DevExpress.Utils.MVVM.Services
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports DevExpress.XtraGauges.Core.Model
Imports DevExpress.XtraGauges.Core.Base
Imports DevExpress.XtraEditors.Popup
Imports MathNet.Numerics
Imports Elegant.Ui
Imports DevExpress.Office.Model
Imports DevExpress.Charts.Native
Imports DevExpress.CodeParser.CSharp
Imports DevExpress.Data
Imports HelixPile.ModMKEShelterSp
Imports Document = Microsoft.Office.Interop.Word.Document
Imports Microsoft.Office.Interop
Imports DevExpress.XtraRichEdit.Commands
Imports System.Reflection
Imports DevExpress.XtraRichEdit.Model
Imports Microsoft.Office.Interop.Word
Imports DevExpress.DashboardWin.Bars
Imports DevExpress.XtraReports.UserDesigner
Imports DevExpress.XtraReports.Native.DAX
Imports DevExpress.Utils.CodedUISupport
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit
Imports DevExpress.Office.Crypto
Imports DevExpress.Diagram.Core.Menus
Imports TopoMarkMapProjections

Partial Module MOD_3D_Project

    Partial Public Class DetectionCollection


        ''' <summary>
        ''' Returns a new DetectionCollection whose lists hold the same elements as this one.
        ''' AddRange keeps element order, so indexes into the source lists still match in the clone.
        ''' Every branch except one fills the list the new instance already holds, so the result
        ''' depends on the constructor creating those lists.
        ''' </summary>
        Public Function Clone() As DetectionCollection
            Dim receive As New DetectionCollection
            ' If the source list is Nothing, the clone keeps whatever list the constructor gave
            ' it; it is not set to Nothing as in the later branches.
            If Not valDETstr3D Is Nothing Then
                receive.valDETstr3D.AddRange(valDETstr3D)
            End If
            ' These lists are copied without a Nothing check, so the source must have them set.
            ' AddRange throws ArgumentNullException when passed Nothing.
            receive.valDETanch3D.AddRange(valDETanch3D)
            receive.valDETwales3D.AddRange(valDETwales3D)
            receive.valNode3D.AddRange(valNode3D)
            receive.valDETwallperimeter3D.AddRange(valDETwallperimeter3D)
            receive.valDetBorings3D.AddRange(valDetBorings3D)
            ' Mirrors a Nothing source as Nothing in the clone, so code that tests these lists for
            ' Nothing behaves the same on the copy.
            If ValConnections Is Nothing Then
                receive.ValConnections = Nothing
            Else
                receive.ValConnections.AddRange(ValConnections)
            End If
            If valCrossSec Is Nothing Then
                receive.valCrossSec = Nothing
            Else
                receive.valCrossSec.AddRange(valCrossSec)
            End If
            ' Like the anchor and wale lists above, valINCL and valSens need a non-Nothing source.
            receive.valINCL.AddRange(valINCL)
            receive.valSens.AddRange(valSens)
            If Not valUtils Is Nothing Then
                receive.valUtils.AddRange(valUtils)
            Else
                receive.valUtils = Nothing
            End If
            If valEXTbuildings Is Nothing Then
                receive.valEXTbuildings = Nothing
            Else
                receive.valEXTbuildings.AddRange(valEXTbuildings)
            End If
            receive.valTopo.AddRange(valTopo)
            If valSubwayLines Is Nothing Then
                receive.valSubwayLines = Nothing
            Else
                receive.valSubwayLines.AddRange(valSubwayLines)
            End If
            If valEmbank Is Nothing Then
                receive.valEmbank = Nothing
            Else
                receive.valEmbank.AddRange(valEmbank)
            End If
            If valSubStations Is Nothing Then
                receive.valSubStations = Nothing
            Else
                receive.valSubStations.AddRange(valSubStations)
            End If
            receive.valDS.AddRange(valDS)
            If valUtilityLines Is Nothing Then
                receive.valUtilityLines = Nothing
            Else
                receive.valUtilityLines.AddRange(valUtilityLines)
            End If
            If valBasementWalls Is Nothing Then
                receive.valBasementWalls = Nothing
            Else
                receive.valBasementWalls.AddRange(valBasementWalls)
            End If
            If valStationOptPositions Is Nothing Then
                receive.valStationOptPositions = Nothing
            Else
                receive.valStationOptPositions.AddRange(valStationOptPositions)
            End If
            If valSupportElementGroupItems Is Nothing Then
                receive.valSupportElementGroupItems = Nothing
            Else
                ' Unlike the other branches, this one creates the list before filling it, so it
                ' does not rely on the new instance already having one.
                receive.valSupportElementGroupItems = New System.Collections.Generic.List(Of PairItemSelection)
                receive.valSupportElementGroupItems.AddRange(valSupportElementGroupItems)
            End If
            If valTunnelBolts Is Nothing Then
                receive.valTunnelBolts = Nothing
            Else
                receive.valTunnelBolts.AddRange(valTunnelBolts)
            End If
            If valPerimeters3D Is Nothing Then
                receive.valPerimeters3D = Nothing
            Else
                receive.valPerimeters3D.AddRange(valPerimeters3D)
            End If
            ' Callers may add to or remove from the clone's lists without changing the source
            ' lists. Changes to shared element objects still show in both.
            Return receive

        End Function

    End Class

    ''' <summary>
    ''' Pairs an integer base index with an ordered list of ItemDetectList groups.
    ''' </summary>
    Public Class TripleDetectionList
        Public IndexBase As Integer
        ''' <summary>
        ''' Created empty with the object, so Items is never Nothing on a new instance and can be
        ''' added to at once.
        ''' </summary>
        Public Items As System.Collections.Generic.List(Of ItemDetectList) = New System.Collections.Generic.List(Of ItemDetectList)
    End Class

    Public Class ItemDetectList
        Public IndexBase As Integer
        ''' <summary>
        ''' Holds plain integers, created empty so callers can add to it without allocating it
        ''' first.
        ''' </summary>
        Public Items As System.Collections.Generic.List(Of Integer) = New System.Collections.Generic.List(Of Integer)
    End Class


End Module
