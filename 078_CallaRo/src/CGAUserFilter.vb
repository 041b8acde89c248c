Option Strict Off
Option Explicit On

Imports CallaRo.SystemCommon.Enumerations
Imports CallaRo.SystemCommon.Interfaces
Imports System.Xml.Serialization

''' <summary>
''' This class manages all the information regarding Advanced settings in the Optimization module of the DataBrowser (Analysis DevTool) 
''' </summary>
''' <remarks></remarks>
Public Class CGAUserFilter

#Region "Members & Properties"

    '''<summary>
    ''' The approach method of GA application. 
    '''</summary>
    ''' <remarks><para>Possible values: </para> 
    ''' <para>Iterative =0</para>
    ''' <para>Sequencial = 1</para>
    ''' </remarks>
    Public GAApproach As CGAFilter.eGAApproaches

    ''' <summary>
    ''' Defines the maximum number of iteration that GA can perform.
    ''' </summary>
    Public MaxIterations As Integer

    ''' <summary>
    ''' Defines the maximum number of successful assessments the GA can have before to stop.
    ''' If all assessments are successful and this counter is reached, the GA stops the simulation.
    ''' </summary>
    Public Generations As Integer

    ''' <summary>
    ''' Defines how many subsequent iterations can be run only to improve the results.
    ''' Rationality: If a simulation (say the first one) can basically find all the values for the params to optimize right away it make not sense to keep the simulation active
    ''' for the other iterations. Then, if after the OPSGensWithoutImprovement is reached the and params are optimized the simulation will conclude.
    ''' </summary>
    Public OPSGensWithoutImprovements As Integer

    ''' <summary>
    ''' Defines the maxmimum number of iterations without improvements before start resetting all the params to random values. 
    ''' This iteration is a kind of restart point for the simulation.
    ''' </summary>
    Public MaxIterationsWithoutImprovement As Integer

    ''' <summary>
    ''' A user's data filter for the GA blocks: its name, the strategy it applies to (empty or "ALL"
    ''' for every one, else a strategy name's start) and the GA block's id in it, its side (1 long,
    ''' -1 short, else both) and its True/False value per record.
    ''' </summary>
    Public Name As String = ""
    Public Strategy As String = ""
    Public GABlockId As Integer
    Public Direction As Integer
    Public Values() As Boolean
    ''' <summary>The date of each of Values (075's engine keeps a client's filter with its dates)</summary>
    Public Dates() As Date
#End Region

End Class
