MODEL FILE,1
SYSTEM,0,0,62.4,lbm/ft3,1,centipoise,0,psia,70,deg. F,14.696,psia,0,False
SOLUTION,0,0.0001,0,lbm/sec,0.0001,1,0.0001,0,psia,0.0001,0,1,1,50000,0,True,True,0
FLUID,None,1,None,0,None,0,0,0,0,0,None,0,None,0,0,0,-3,None,5,0,0,0,0,0,-3,None,5,0,0,0,0,0,-3,None,5,0,0,0,0,0,-3,None,5,0,0,0,0,0,-3,None,5,0,0,0,0,0,-3,None,None,0,0,None,-99999,0,None,0,-3,None,5,0,0,0,0,0,-3,None,5,0,0,0,0,0,-3,None,5,0,0,0,0,0,-3,None,None,0,0,9,0,None,0,0
GROUP,Upper Loop,0,True,Water,1,70,deg. F,14.7,psia
PIPE,1,Pipe 1,1,2,100,feet,6,inches,0.0018,inches,1,0,0,0,inches,0,feet2,1,0,1,1,1,0,0,0,1,0,0,None,0,0,0,deg. F
PIPE,2,Pipe 2,2,3,100,feet,6,inches,0.0018,inches,1,0,0,0,inches,0,feet2,1,0,1,1,1,0,0,0,1,0,0,None,0,0,0,deg. F
JUNCTION,1,Supply Tank,2,100,feet,1,-1,1,-1,8,0,0,0,0,10,0,feet,1,atm,0,None,70,deg. F,0,0,0,0,NA,None,0,0,100,feet,0,0,None,0,None,0,0,None,1,feet,1,None,0,0,0,0,0,0,0,-1,-1,0,None,-1,-1,-1,-1,-1,-1,0,None,-1,-1,-1,-1,seconds,1,None,0,seconds,1,None,0,0,None,0,None,0,0,None,0,True,None,True,False
JUNCTION,2,Check Valve,10,90,feet,1,0,2,1,-2,1,1,5,0,0,0,1,0,0,0.000004,0,0,0,gal/min,1,psid,0,None,0,0,None,0,None,0,0,0,0,0,0,0,90,0,0,0,0,0,0,0,NA,0,1,None,0,None,,0,0,0
JUNCTION,3,Lower Tank,2,50,feet,1,-1,1,2,8,0,0,0,0,10,0,feet,1,atm,0,None,70,deg. F,0,0,0,0,NA,None,0,0,50,feet,0,0,None,0,None,0,0,None,1,feet,1,None,0,0,0,0,0,0,0,-1,-1,0,None,-1,-1,-1,-1,-1,-1,0,None,-1,-1,-1,-1,seconds,1,None,0,seconds,1,None,0,0,None,0,None,0,0,None,0,True,None,True,False
