// Brivelin.* is the earlier name of Torvolio.*: the names this part spells out in full
// (Brivelin.CyMath..., Brivelin.PrilaZo...) are read as the Torvolio ones.
global using Brivelin = Torvolio;
