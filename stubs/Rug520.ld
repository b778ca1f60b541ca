"_RugCalc@64" = RugCalc;
