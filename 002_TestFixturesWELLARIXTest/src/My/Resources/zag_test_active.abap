*&---------------------------------------------------------------------*
*& Report  ZAG_ACTIVE
*&---------------------------------------------------------------------*
*&
*& The program is kept active for breakpoint tests
*&
*&---------------------------------------------------------------------*

report  zag_active.

data counter type i.
counter = counter + 1.
write / 'active'.
write / counter.
