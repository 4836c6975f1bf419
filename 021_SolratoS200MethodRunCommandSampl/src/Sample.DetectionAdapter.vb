' Gives the Sample command a DetectionAdapter field whose events the class can handle.
Option Explicit On
Option Strict On

Imports System.Windows.Forms

Imports Solrato.Environment

Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Imports Solrato.Utility.Framework

Imports Solrato.Framework
Imports Solrato.MethodRun.Editor

Partial Public Class Sample
    Inherits BaseCommand


    ''' <summary>
    ''' WithEvents moves Handles-clause handlers to whatever adapter is assigned here.
    ''' </summary>
    Private WithEvents _detectionAdapter As DetectionAdapter


End Class
