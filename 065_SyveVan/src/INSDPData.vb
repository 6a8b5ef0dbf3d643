Imports System.Windows.Forms
Imports Microsoft.VisualBasic
