Option Strict Off
Option Explicit On 

Imports Act.Framework

''' <summary>
''' Reader's FW APIs
''' 
''' </summary>
Friend Module ACTMod

    ''' <summary>
    ''' Global environment variables
    ''' </summary>        
    Friend g_act As ActFramework
    Friend g_lookupTable As Hashtable
    ''' <summary>
    ''' Typed as Object, so member calls are late-bound under Option Strict Off and fail only at
    ''' run time.
    ''' </summary>
    Friend g_group_list As Object
    Friend g_contact_separator As String
    Friend g_person_separator As String
    Friend g_PKSAppPath As String

    'Touch Screen Task to update reality check before entering Act Actions
    Friend g_TaskToUpdateList As Collection
    ''' <summary>
    ''' A VB Collection counts items from 1, not 0.
    ''' </summary>
    Friend g_TaskToClearList As Collection

End Module
