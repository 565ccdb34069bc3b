''' <summary>
''' Codes shared by the product code and the calculation. Most are Object fields rather than Const,
''' so a Select Case against them compares at run time and their values can be changed while
''' running.
''' </summary>
Module Mod_RotaConst

    ''' <summary>
    ''' costante che definisce il tipo materiale usato per la costruzone delle ruote
    ''' </summary>
    ''' <remarks></remarks>
    Public AL_RECULIB As Object = 1
    ''' <summary>
    ''' Material codes 1 to 6 equal the MATROTA_ values that SiglaMateriale tests. AS_RECULIB (7)
    ''' has no MATROTA_ value there and yields "XX".
    ''' </summary>
    Public AR_RECULIB As Object = 2
    Public AT_RECULIB As Object = 3
    Public AZ_RECULIB As Object = 4
    Public AC_RECULIB As Object = 5
    Public AH_RECULIB As Object = 6
    Public AS_RECULIB As Object = 7

    ''' <summary>
    ''' Velocita massima
    ''' </summary>
    ''' <remarks></remarks>
    Public VELOCITA_MAX As Object = 8.0
    ''' <summary>
    ''' Velocita minima
    ''' </summary>
    ''' <remarks></remarks>
    Public VELOCITA_MIN As Object = 0.5
    ''' <summary>
    ''' roto ruota con flusso celatato
    ''' </summary>
    ''' <remarks></remarks>
    Public ROTA_DIMENSIONAMENTO As Object = 1
    ''' <summary>
    ''' legge rotazione ruota già scelta con flusso libero
    ''' </summary>
    ''' <remarks></remarks>
    Public ROTA_VERIFICA As Object = 2
    ''' <summary>
    ''' indica se le 2 ruote sono in serie 
    ''' </summary>
    ''' <remarks></remarks>
    Public ROTA_IN_SERIE As Object = 3
    ''' <summary>
    ''' indica se le 2 ruote sono in parallelo
    ''' </summary>
    ''' <remarks></remarks>
    Public ROTA_IN_PARALLELO As Object = 4

    ''' <summary>
    ''' constanti che rappresentano i materiali usati per la costruzione dell recu
    ''' </summary>
    ''' <remarks></remarks>
    'AL_RECULIB
    Public MATROTA_AL As Object = 1
    'AR_RECULIB
    Public MATROTA_AR As Object = 2
    'AT_RECULIB
    Public MATROTA_AT As Object = 3
    'AZ_RECULIB
    Public MATROTA_AZ As Object = 4
    'AC_RECULIB
    Public MATROTA_AC As Object = 5
    'AH_RECULIB
    Public MATROTA_AH As Object = 6

    ''' <summary>
    ''' definisce il diametro massimo al di sotto del quale si puo recuperare
    ''' </summary>
    ''' <remarks></remarks>
    Public DIA_MAX_RECU As Object = 2500
    ''' <summary>
    ''' definisce il diametro massimo
    ''' </summary>
    ''' <remarks></remarks>
    Public DIA_MAX As Object = 4200

    ''' <summary>
    ''' definisce il diametro minimo al di sotto del quale si deve recuperare
    ''' </summary>
    ''' <remarks></remarks>
    Public DIA_MIN As Object = 500
    ''' <summary>
    ''' definisce che non c e telaio
    ''' </summary>
    ''' <remarks></remarks>
    Public NO_TELAIO As Object = 0

    ''' <summary>
    ''' definisce che il telaio e standard per tutti i diametri
    ''' </summary>
    ''' <remarks></remarks>
    Public TELAIO_STD As Object = 1

    ''' <summary>
    ''' definisce che nua ruota esempio Telaio compreso e quindi non smontabile
    ''' </summary>
    ''' <remarks></remarks>
    Public TELAIO_TD As Object = 2


    ''' <summary>
    ''' costante che definisce la ruota intera P
    ''' </summary>
    ''' <remarks></remarks>
    Public ROTOR_INTERO As Object = 0

    ''' <summary>
    ''' definisce che la Ruota e Settorizzata ma non montata
    ''' </summary>
    ''' <remarks></remarks>
    Public ROTOR_SETT_NOMONTATO As Object = 1

    ''' <summary>
    ''' definisce Ruota Settorizzata 
    ''' </summary>
    ''' <remarks></remarks>
    Public ROTOR_SETT_MONTATO As Object = 2

    ''' <summary>
    ''' define il mot senza driver
    ''' </summary>
    ''' <remarks></remarks>
    Public DU_NONE As Object = 0

    ''' <summary>
    ''' define il mot con DRiver che mantiene le rpm costanti DU_CONST_RPM
    ''' </summary>
    ''' <remarks></remarks>
    Public DU_CONST_RPM As Object = 1
    ''' <summary>
    ''' definisce il motore con conympax
    ''' </summary>
    ''' <remarks></remarks>
    Public DU_MINIMAX As Object = 2

    ''' <summary>
    ''' Definisce il Driver che mantiene le solo il motore
    ''' </summary>
    ''' <remarks></remarks>
    Public DU_MOTOR_ONLY As Object = 3

    ''' <summary>
    ''' SiglaDrive writes this drive as "U", and with wiring it counts as "MC".
    ''' </summary>
    Public DU_MONOFASE As Object = 4

    ''' <summary>
    ''' Definisce il Cnovertitore Emotron
    ''' </summary>
    ''' <remarks></remarks>
    Public DU_EMOTRON As Object = 5
    ''' <summary>
    ''' Definisce il convertitore Yaskavia
    ''' </summary>
    ''' <remarks></remarks>
    Public DU_OJ As Object = 6

    ''' <summary>
    ''' Definisce il Driver che mantiene le solo il motore
    ''' </summary>
    ''' <remarks></remarks>
    Public DU_MOTOR_ONLY_UL As Object = 7

    ''' <summary>
    ''' SiglaDrive writes "O". With wiring it is grouped with DU_OJ as "RC".
    ''' </summary>
    Public DU_OJ_UL As Object = 8

    ''' <summary>
    ''' definisce che la noive non ha la power belt
    ''' </summary>
    ''' <remarks></remarks>
    Public POWER_STD As Object = 0

    ''' <summary>
    ''' definisce che la nunve hhai1 delle power belt
    ''' </summary>
    ''' <remarks></remarks>
    Public POWER_PP As Object = 1

    ''' <summary>
    ''' POWER_VB and POWER_PB give "VB" and "PB". POWER_STD and unknown values give an empty
    ''' segment.
    ''' </summary>
    Public POWER_VB As Object = 2

    Public POWER_PB As Object = 3

    ''' <summary>
    ''' Pitch indexes 1 to 5 map to N, E, C, M and L in SiglaPasso. Any other value, RPASSO_ALL
    ''' included, gives "XX".
    ''' </summary>
    Public Const RPASSO_N As Integer = 1
    Public Const RPASSO_E As Integer = 2
    Public Const RPASSO_C As Integer = 3
    Public Const RPASSO_M As Integer = 4
    Public Const RPASSO_L As Integer = 5
    
    ''' <summary>
    ''' definisce tutti i passi
    ''' </summary>
    ''' <remarks></remarks>
    Public Const RPASSO_ALL As Integer = 10

    ''' <summary>
    ''' In SiglaMatTelaio ZN 0 gives T, TV 1 gives V, ALU 2 gives Z and IX 3 gives I. ALU is
    ''' numbered before IX.
    ''' </summary>
    Public Const MAT_TEL_ZN As Integer = 0
    Public Const MAT_TEL_TV As Integer = 1
    Public Const MAT_TEL_ALU As Integer = 2
    Public Const MAT_TEL_IX As Integer = 3

End Module
