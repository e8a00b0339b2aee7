report zag_block_test.

form first.
  if sy-subrc = 0.
    write / 1.

  loop at itab into wa.
    write / wa.



class lcl definition.

  public section.
    methods m.



class lcl implementation.
  method m.


  do 3 times.

    case sy-index.
      when 1.

      when 2.
        while x < 3.
          x = x + 1.



  select * from sflight into wa.
  endselect.




  try.
    catch cx_root.



  endtry.
