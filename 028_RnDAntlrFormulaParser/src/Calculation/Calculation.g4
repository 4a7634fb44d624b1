// The formula language of calculated cells, info fields and formulation parameters: NCalc
// expressions whose variables are accessor chains (Name, a.b, a[2], a['text']). The callers
// rewrite each variable and hand the formula on to NCalc, so hidden tokens (spaces) stay in the
// token stream and every token keeps its text.
grammar Calculation;

options { contextSuperClass = RnD.AntlrFormulaParser.ParserRuleContextWithBounds; }

formula : expr EOF ;

expr
    : LPAREN expr RPAREN                                        # parenthesis
    | op=(MINUS | PLUS | BANG | NOT | TILDE) expr               # unary
    | expr op=POW expr                                          # power
    | expr op=(STAR | SLASH | PERCENT) expr                     # multiplicative
    | expr op=(PLUS | MINUS) expr                               # additive
    | expr op=(SHL | SHR) expr                                  # shift
    | expr op=(LT | LE | GT | GE) expr                          # relational
    | expr op=(EQ | EQEQ | NE | LTGT) expr                      # equality
    | expr NOT? IN LPAREN arguments? RPAREN                     # inlist
    | expr op=(AMP | CARET | PIPE) expr                         # bitwise
    | expr op=(AND | ANDAND) expr                               # logicaland
    | expr op=(OR | OROR) expr                                  # logicalor
    | <assoc=right> expr QUESTION expr COLON expr               # ternary
    | ID LPAREN arguments? RPAREN                               # functioncall
    | literal                                                   # constant
    | variable                                                  # variablereference
    ;

arguments : expr (COMMA expr)* ;

literal : INT | FLOAT | STR | DATE | TRUE | FALSE ;

variable : variableexpr ;

variableexpr
    : baseobj=variableexpr DOT property=ID                      # propertyaccessor
    | baseobj=variableexpr LBRACKET arrayindex RBRACKET         # arrayaccessor
    | baseobj=variableexpr LBRACKET STR RBRACKET                # stringproperty
    | ID                                                        # simplevar
    ;

arrayindex : INT ;

TRUE  : [Tt][Rr][Uu][Ee] ;
FALSE : [Ff][Aa][Ll][Ss][Ee] ;
AND   : [Aa][Nn][Dd] ;
OR    : [Oo][Rr] ;
NOT   : [Nn][Oo][Tt] ;
IN    : [Ii][Nn] ;

ID    : [a-zA-Z_\u00C0-\uFFFF] [a-zA-Z_0-9\u00C0-\uFFFF]* ;
FLOAT : [0-9]* '.' [0-9]+ EXPONENT? | [0-9]+ EXPONENT ;
INT   : [0-9]+ ;
STR   : '\'' ('\\' . | ~['\\])* '\'' | '"' ('\\' . | ~["\\])* '"' ;
DATE  : '#' ~[#\r\n]* '#' ;
fragment EXPONENT : [eE] [+-]? [0-9]+ ;

LPAREN   : '(' ;
RPAREN   : ')' ;
LBRACKET : '[' ;
RBRACKET : ']' ;
DOT      : '.' ;
COMMA    : ',' ;
QUESTION : '?' ;
COLON    : ':' ;
POW      : '**' ;
STAR     : '*' ;
SLASH    : '/' ;
PERCENT  : '%' ;
PLUS     : '+' ;
MINUS    : '-' ;
SHL      : '<<' ;
SHR      : '>>' ;
LE       : '<=' ;
GE       : '>=' ;
LTGT     : '<>' ;
LT       : '<' ;
GT       : '>' ;
EQEQ     : '==' ;
EQ       : '=' ;
NE       : '!=' ;
BANG     : '!' ;
TILDE    : '~' ;
ANDAND   : '&&' ;
OROR     : '||' ;
AMP      : '&' ;
PIPE     : '|' ;
CARET    : '^' ;

WS : [ \t\r\n]+ -> channel(HIDDEN) ;
