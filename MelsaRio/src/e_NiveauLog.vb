' Severity levels attached to journal events; Critique marks general application errors.
Option Infer On

Public Enum e_NiveauLog
    Evenement
    Avertissement
    Erreur
    Critique
    Succes
End Enum
