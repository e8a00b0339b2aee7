FUNCTION z_rogue_newline_in_interface.
*"----------------------------------------------------------------------
*"*"Local interface:
*"  IMPORTING
*"     VALUE(IV_LGNUM) TYPE  LGNUM
*"     VALUE(IV_LGTYP) TYPE  LGTYP
*"     VALUE(IV_LGPLA) TYPE  LGPLA
*"----------------------------------------------------------------------

ENDFUNCTION.
