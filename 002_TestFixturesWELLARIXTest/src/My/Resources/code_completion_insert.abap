*&---------------------------------------------------------------------*
*& Report  COCOINSERT
*&---------------------------------------------------------------------*

report cocoinsert.

class cl_demo definition.
  public section.
    class-methods run importing text type string.
endclass.

start-of-selection.
data: gv_object type ref to object
*data gv_text type string.
*data gv_count type i.
* the call below is completed
* with its parameters
*
call method cl_gui_frontend_services=>upload


perform m





form mysubroutine tables param1 using param2.
endform.
