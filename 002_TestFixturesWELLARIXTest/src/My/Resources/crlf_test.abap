*&---------------------------------------------------------------------*
report  zce_test

type-pools ole2.
type-pools cndp.

data xpm type string.

*
*
*

write / 'crlf'.
write / xpm.
