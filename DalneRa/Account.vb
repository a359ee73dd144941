Imports Consoft.CLogic
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient
''' <summary>
''' Holds the balance and budget amounts of one account for a year, department and branch.
''' </summary>
Public Class Account
    Public year As String
    Public infoType As String 'BALANCE, PRESUPUESTO, FCSTCI,....
    Public account As String
    Public dept As String
    Public branch As String


    ''' <summary>
    ''' Every amount starts at zero, so figures that are never loaded still add as zero.
    ''' </summary>
    Public InitialBalance As Double = 0 ' saldo inicial
    Public MonthBalance As Double = 0 'saldo mes
    Public AccumulatedBalance As Double = 0 ' saldo del periodo


    Public PreviewMonthBalance As Double = 0 'saldo del mes presupuestado
    Public Sal00Balance As Double = 0

    Public InitialBudget As Double = 0 ' saldo inicial
    Public MonthBudget As Double = 0 'saldo mes

    Public AccumulatedBudget As Double = 0 ' saldoacumulado
    Public PreviewMonthBudged As Double = 0 'saldo del mes presupuestado

    Public Sal00Budget As Double = 0

    Public MonthPreviewYear As Double = 0 'saldo mes anio previo
    Public AccumulatedPreviewYear As Double = 0 ' saldoacumulado anio previo


End Class
