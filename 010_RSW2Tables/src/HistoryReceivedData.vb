Imports SolnoLio
