Imports System.Windows
Imports System
Imports System.Data.SQLite


Partial Public Class MainWindow
    Inherits System.Windows.Window


#Region "Declaration"


    ' ============================== MENU MILIEU =============================
    ' ========================================================================


    ' Day select

#End Region
#Region "Channel graph"
    ' LabelChannel
    ' Channels graph


    ' Button Next and Previous point

    ' LabelChannel


    ' Channel Graph zoom


    ' Slider End

#End Region

    ' ============================== MENU DROIT ==============================
    ' ========================================================================


    ' Add Buttons

    ' Media

    ' PWM / RGB / RGBW

    ' OUT / IN
    ' Delete



    ' Retour Arrière

    ' Avance

    ' Import

    ' Slider 
    ' Slider Begin
    ' Slider Time


    ' Bouton Lecture


End Class
