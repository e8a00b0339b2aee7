class cl_abap_editor definition inheriting from cl_gui_control.
	public section.
		constants: true type i value 1.
		constants: false type i value 0.

		methods initialize.

		methods constructor
			importing
				lifetime type i optional
				shellstyle type i optional
endclass.
