Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO


Module ModLangue

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias _
            "GetPrivateProfileStringA" (ByVal lpApplicationName As String,
                                        ByVal lpKeyName As String, ByVal lpDefault As String,
                                        ByVal lpReturnedString As StringBuilder,
                                        ByVal nSize As Integer,
                                        ByVal lpFileName As String) As Integer

    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias _
            "WritePrivateProfileStringA" (ByVal lpApplicationName As String,
                                          ByVal lpKeyName As String,
                                          ByVal lpString As String, ByVal lpFileName As String) As Integer

    '-------------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------
    'LANGUE ....
    '   langue              langue en cours obtenu lors de get_langage
    '--------------------------------------------------------------------------------------------------------------
    'FICHIERS UTILISES
    '   fichier_init        fichier contenant toutes les données de config du logiciel
    '   fichier_lang        fichier contenant les items de langage
    '--------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------
    Const MAX_ENTRY = 32768
    ''' <summary>
    ''' The path is fixed once, from the directory current when the module is first used. Later
    ''' directory changes do not move it, but Get_Item builds its path again on every call.
    ''' </summary>
    Dim Fichier As String = Directory.GetCurrentDirectory & "\cm.ini"
    ''' <summary>
    ''' Holds up to 51 name/text pairs. A call to Get_Item overwrites rows from 0 and leaves later
    ''' rows from earlier calls, so only the count it returns says how many rows are valid.
    ''' </summary>
    Public Langage_Item(50, 2) As String
    '--------------------------------------------------------------------------------------------------------------
    '       SUB    Get_langage
    Function Get_Langage() As Integer

        langue = LireINI("GENERAL", "Langage")

    End Function

    ''' <summary>
    ''' Returns the number of pairs read from the form's section. On any failure it shows a message
    ''' box and returns 0.
    ''' </summary>
    Function Get_Item(ByVal langue As String, ByVal form_item As String) As Integer
        Dim fich As Stream = Nothing
        Dim Langs() As String = New String(2) {}
        Dim test As String
        Dim tablangage As String
        Dim i As Integer

        '..........................................................
        '     Initialise les chaines de langue sur les formulaires
        '...........................................................

        ' on crée la chaine de char à rechercher
        test = "[" & form_item & "]"
        tablangage = ""
        i = 0

        ' On lit le fichier
        Try
            ' ouverture du fichier
            fich = File.OpenRead(Directory.GetCurrentDirectory & "\Lang\" & langue & ".lng")
            If fich IsNot Nothing Then
                ' On crée une instance de StreamReader
                Dim objReader As StreamReader
                ' Read in the system's code page, as the INI functions read cm.ini.
                objReader = New StreamReader(fich, Encoding.Default)
                ' Se positionne au début du fichier
                objReader.BaseStream.Seek(0, SeekOrigin.Begin)
                ' Tant que l'on n'est pas à la fin on boucle
                While objReader.Peek() > -1
                    ' On lit la ligne
                    tablangage = objReader.ReadLine()
                    ' A repeated header is read again and its pairs are appended after the earlier
                    ' ones.
                    If (tablangage = test) Then
                        ' The section ends at the first empty line. At end of file ReadLine gives
                        ' Nothing, which VB compares equal to "", so the loop also stops there.
                        While (tablangage <> "")
                            tablangage = objReader.ReadLine()
                            If (tablangage <> "") Then
                                ' The split happens only at the first '=', so a text may contain
                                ' '='. A line without '=' has no second part and ends in the
                                ' Catch.
                                Langs = Split(tablangage, "=", 2)
                                Langage_Item(i, 0) = Langs(0)
                                Langage_Item(i, 1) = Langs(1)
                                i = i + 1

                            End If

                        End While
                    End If
                End While
                objReader.Close()
                fich.Close()
                Get_Item = i

            Else
                MsgBox("Unexpected error n°1245. Please contact Northwind Software.")
                Get_Item = 0
            End If

        Catch ex As Exception
            ' This is also reached when a section holds more than 51 pairs.
            If fich IsNot Nothing Then fich.Close()
            MsgBox("Unexpected error n°1246. Please contact Northwind Software.")
            Get_Item = 0
        End Try

    End Function
    Function Affiche_Item(ByVal Nb_Item As Integer, ByRef Nom_Form As System.Windows.Forms.Form) As Integer
        Dim i As Integer

        '...........................................................
        '     Initialise les chaines de langue sur les formulaires
        '...........................................................

        For i = 0 To Nb_Item - 1
            ' Names are looked up only among the form's direct controls. A name not found there
            ' gives Nothing, and the assignment throws.
            Nom_Form.Controls.Item(Langage_Item(i, 0)).Text = Langage_Item(i, 1)

        Next
    End Function
    Public Function LireINI(ByVal Entete As String, ByVal Variable As String) As String

        'Initialise une Chaine de Caracteres
        Dim result As String = ""
        Dim infos As String
        ' Initialise une Variable Numerique
        Dim retour As Integer

        Try
            ' Copier les Informations dans le StringBuilder
            Dim infospriv As New StringBuilder(MAX_ENTRY)
            ' Returns "" when the file, section or key is missing. Values longer than MAX_ENTRY
            ' characters come back cut.
            retour = GetPrivateProfileString(Entete, Variable, result,
                                            infospriv, MAX_ENTRY, Fichier)

            ' Copier la Valeur StringBuilder dans une Chaine de Caracteres
            infos = infospriv.ToString

        Catch

            infos = result
        End Try

        Return infos

    End Function

    Public Function LireVar(ByVal Entete As String, ByVal Variable As String, ByVal Fichier_Lng As String) As String
        'Initialise une Chaine de Caracteres
        Dim result As String = "toto"
        Dim infos As String
        ' Initialise une Variable Numerique
        Dim retour As Integer
        Try
            ' Copier les Informations dans le StringBuilder
            Dim infospriv As New StringBuilder(MAX_ENTRY)
            ' "toto" comes back when the key is absent, so callers can tell a missing key from an
            ' empty value.
            retour = GetPrivateProfileString(Entete, Variable, result,
                                            infospriv, MAX_ENTRY, Fichier_Lng)

            ' Copier la Valeur StringBuilder dans une Chaine de Caracteres
            infos = infospriv.ToString

        Catch
            infos = result
        End Try

        Return infos
    End Function

    ''' <summary>
    ''' Returns the value held before the write, or "toto" if there was none.
    ''' </summary>
    Function EcrireVar(ByVal Entete As String, ByVal Variable As String, ByVal Fichier_Lng As String, ByVal chaine As String) As String
        'Initialise une Chaine de Caracteres
        Dim result As String = "toto"
        Dim infos As String
        ' Initialise une Variable Numerique
        Dim retour_ecriture As Integer
        Dim retour_lecture As Integer


        ' Pas besoin de lire mais écriture pour test d'existence du fichier ini
        ' et fermeture automatique
        'place la valeur lue au moment de lire.
        Try
            ' Copier les Informations dans le StringBuilder
            Dim infospriv As New StringBuilder(MAX_ENTRY)
            retour_lecture = GetPrivateProfileString(Entete, Variable, result,
                                            infospriv, MAX_ENTRY, Fichier_Lng)
            ' The write creates the file or section if it does not exist yet.
            retour_ecriture = CInt(WritePrivateProfileString(Entete, Variable, chaine, Fichier_Lng))
            ' Copier la Valeur StringBuilder dans une Chaine de Caracteres
            infos = infospriv.ToString
        Catch
            infos = result
        End Try
        Return infos
    End Function

End Module
