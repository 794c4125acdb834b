MODEL FILE,1
SYSTEM,0,0,62.4,lbm/ft3,1,centipoise,0,psia,70,deg. F,14.696,psia,0,False
SOLUTION,0,0.0001,0,lbm/sec,0.0001,1,0.0001,0,psia,0.0001,0,1,1,50000,0,True,True,0
GROUP,Jet Pump Line,0,False,,0,0,None,0,None,2,1,2,0
PIPE,1,Suction Pipe,1,2,50,feet,4,inches,0.0018,inches,1
PIPE,2,Discharge Pipe,2,3,100,feet,4,inches,0.0018,inches,1
JUNCTION,1,Supply Tank,2,100,feet,1,-1,1,-1,8,0,0,0,0,10,0,feet,1,atm,0,None,70,deg. F,0,0,0,0,NA,None,0,0,100,feet,0,0,None,0,None,0,0,None,1,feet,1,None,0,0,0,0,0,0,0,-1,-1,0,None,-1,-1,-1,-1,-1,-1,0,None,-1,-1,-1,-1,seconds,1,None,0,seconds,1,None,0,0,None,0,None,0,0,None,0,True,None,True,False
JUNCTION,2,Jet Pump,18,0,feet,1,0,2,1,-2,8,3,1.2,0.5,0,10,gal/min,0,50,feet,70,deg. F,0,NA
JUNCTION,3,Receiving Tank,2,80,feet,1,-1,1,2,8,0,0,0,0,10,0,feet,1,atm,0,None,70,deg. F,0,0,0,0,NA,None,0,0,80,feet,0,0,None,0,None,0,0,None,1,feet,1,None,0,0,0,0,0,0,0,-1,-1,0,None,-1,-1,-1,-1,-1,-1,0,None,-1,-1,-1,-1,seconds,1,None,0,seconds,1,None,0,0,None,0,None,0,0,None,0,True,None,True,False
