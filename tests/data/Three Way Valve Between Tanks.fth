MODEL FILE,1
SYSTEM,0,0,62.4,lbm/ft3,1,centipoise,0,psia,70,deg. F,14.696,psia,0,False
SOLUTION,0,0.0001,0,lbm/sec,0.0001,1,0.0001,0,psia,0.0001,0,1,1,50000,0,True,True,0
PIPE,1,Supply Pipe,1,2,50,feet,6,inches,0.0018,inches,1
PIPE,2,Discharge Pipe,2,3,100,feet,6,inches,0.0018,inches,1
PIPE,3,Branch Pipe,2,4,100,feet,6,inches,0.0018,inches,1
JUNCTION,1,Supply Tank,2,100,feet,1,-1,1,-1,8,0,0,0,0,10,0,feet,1,atm,0,None,70,deg. F,0,0,0,0,NA,None,0,0,100,feet,0,0,None,0,None,0,0,None,1,feet,1,None,0,0,0,0,0,0,0,-1,-1,0,None,-1,-1,-1,-1,-1,-1,0,None,-1,-1,-1,-1,seconds,1,None,0,seconds,1,None,0,0,None,0,None,0,0,None,0,True,None,True,False
JUNCTION,2,Three-Way Valve,27,0,feet,1,0,3,1,-2,-3,1,1,0,30,50,50,0,0,Percent,4,None,inches2,None,inches2,2,0,0,0,100,12,100,100,12,0,0,False,-1,0,0,None,0,0,-1,-1,None,1,None,0,False,-1,0,0,None,0,0,-1,-1,None,1,None,0,0,0,NA,0,1,None,0,None,,0,0,0
JUNCTION,3,Receiving Tank,2,80,feet,1,-1,1,2,8,0,0,0,0,10,0,feet,1,atm,0,None,70,deg. F,0,0,0,0,NA,None,0,0,80,feet,0,0,None,0,None,0,0,None,1,feet,1,None,0,0,0,0,0,0,0,-1,-1,0,None,-1,-1,-1,-1,-1,-1,0,None,-1,-1,-1,-1,seconds,1,None,0,seconds,1,None,0,0,None,0,None,0,0,None,0,True,None,True,False
JUNCTION,4,Second Tank,2,60,feet,1,-1,1,3,8,0,0,0,0,10,0,feet,1,atm,0,None,70,deg. F,0,0,0,0,NA,None,0,0,60,feet,0,0,None,0,None,0,0,None,1,feet,1,None,0,0,0,0,0,0,0,-1,-1,0,None,-1,-1,-1,-1,-1,-1,0,None,-1,-1,-1,-1,seconds,1,None,0,seconds,1,None,0,0,None,0,None,0,0,None,0,True,None,True,False
