# init.tcl: placeholder copied to the OpenSees work folder (lib\tcl8.6) at start; the program amends it before an OpenSees run.
