# Stand-in for EGRET: the plug-in's nwis.R script loads the package and calls nothing in it.
NULL
