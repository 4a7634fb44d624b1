// The subset of Transact-SQL that the query objects run (016 QueryObject/SqlQueryMethods): one
// SELECT (with CTEs, joins, subqueries, UNION) or one EXEC of a procedure with constant
// arguments. The callers walk the constants (ConstantContext: STRING, DECIMAL, FLOAT) to make them
// parameters and the table names (Table_nameContext.table) to map tables to their views.
// The lexer sees upper-cased input (CaseChangingCharStream), so keywords are written in capitals.
// Token numbers matter: the caller refuses any query holding a token of type 202 or 203, the two
// kinds of comment, so the rules keep this order (185 reserved keywords, 10 other keywords,
// six literal kinds, then the comments).
grammar TSQLParser;

options { contextSuperClass = RnD.AntlrFormulaParser.ParserRuleContextWithBounds; }

select_statement_standalone : (select_statement | procedure_call) SEMI? EOF ;

procedure_call : (EXEC | EXECUTE) func_proc_name (constant (COMMA constant)*)? ;

func_proc_name : ((database=id DOT)? schema=id DOT)? procedure=id ;

select_statement : with_expression? query_expression order_by_clause? ;

with_expression : WITH common_table_expression (COMMA common_table_expression)* ;

common_table_expression : id (LR_BRACKET column_name_list RR_BRACKET)? AS LR_BRACKET select_statement RR_BRACKET ;

column_name_list : id (COMMA id)* ;

query_expression : (query_specification | LR_BRACKET query_expression RR_BRACKET) union* ;

union : (UNION ALL? | EXCEPT | INTERSECT) (query_specification | LR_BRACKET query_expression RR_BRACKET) ;

query_specification
    : SELECT (ALL | DISTINCT)? top_clause? select_list
      (FROM table_sources)?
      (WHERE where=search_condition)?
      (GROUP BY group_by_item (COMMA group_by_item)*)?
      (HAVING having=search_condition)?
    ;

top_clause : TOP (DECIMAL | LR_BRACKET expression RR_BRACKET) PERCENT? (WITH TIES)? ;

order_by_clause
    : ORDER BY order_by_expression (COMMA order_by_expression)*
      (OFFSET expression (ROW | ROWS) (FETCH (FIRST | NEXT) expression (ROW | ROWS) ONLY)?)?
    ;

order_by_expression : expression (ASC | DESC)? ;

group_by_item : expression ;

select_list : select_list_elem (COMMA select_list_elem)* ;

select_list_elem
    : (id DOT)* STAR
    | column_alias EQUAL expression
    | expression (AS? column_alias)?
    ;

column_alias : id | STRING ;

table_sources : table_source (COMMA table_source)* ;

table_source : table_source_item joined_table* ;

joined_table
    : (INNER | (LEFT | RIGHT | FULL) OUTER?)? JOIN table_source ON search_condition
    | CROSS JOIN table_source_item
    | (CROSS | OUTER) APPLY table_source_item
    ;

table_source_item
    : function_call as_table_alias?
    | table_name table_hints? as_table_alias? table_hints?
    | LR_BRACKET select_statement RR_BRACKET as_table_alias (LR_BRACKET column_name_list RR_BRACKET)?
    | LR_BRACKET table_source RR_BRACKET
    ;

table_hints : WITH LR_BRACKET id (COMMA id)* RR_BRACKET ;

as_table_alias : AS? id ;

table_name : ((database=id DOT)? schema=id DOT)? table=id ;

search_condition : search_condition_and (OR search_condition_and)* ;

search_condition_and : search_condition_not (AND search_condition_not)* ;

search_condition_not : NOT? predicate ;

predicate
    : EXISTS LR_BRACKET select_statement RR_BRACKET
    | expression comparison_operator expression
    | expression comparison_operator (ALL | SOME | ANY) LR_BRACKET select_statement RR_BRACKET
    | expression NOT? BETWEEN expression AND expression
    | expression NOT? IN LR_BRACKET (select_statement | expression_list) RR_BRACKET
    | expression NOT? LIKE expression (ESCAPE expression)?
    | expression IS NOT? NULL
    | LR_BRACKET search_condition RR_BRACKET
    ;

comparison_operator : EQUAL | NOT_EQUAL | GREATER | LESS | GREATER_EQUAL | LESS_EQUAL | NOT_LESS | NOT_GREATER ;

expression_list : expression (COMMA expression)* ;

expression
    : constant                                                          # constant_expression
    | NULL                                                              # null_expression
    | LOCAL_ID                                                          # variable_expression
    | function_call                                                     # function_call_expression
    | case_expression                                                   # case_expr
    | full_column_name                                                  # column_ref_expression
    | LR_BRACKET expression RR_BRACKET                                  # bracket_expression
    | LR_BRACKET select_statement RR_BRACKET                            # subquery_expression
    | op=(PLUS | MINUS | BIT_NOT) expression                            # unary_operator_expression
    | expression op=(STAR | DIVIDE | MODULE) expression                 # binary_operator_expression
    | expression op=(PLUS | MINUS | BIT_AND | BIT_OR | BIT_XOR) expression # binary_operator_expression
    | expression COLLATE id                                             # collate_expression
    ;

case_expression
    : CASE expression (WHEN expression THEN expression)+ (ELSE expression)? END
    | CASE (WHEN search_condition THEN expression)+ (ELSE expression)? END
    ;

function_call
    : (CAST | TRY_CAST_ID) LR_BRACKET expression AS data_type RR_BRACKET
    | (CONVERT | TRY_CONVERT) LR_BRACKET data_type COMMA expression (COMMA expression)? RR_BRACKET
    | scalar_function_name LR_BRACKET (STAR | (ALL | DISTINCT)? expression_list)? RR_BRACKET over_clause?
    | (CURRENT_TIMESTAMP | CURRENT_USER | SESSION_USER | SYSTEM_USER | CURRENT_DATE | CURRENT_TIME)
    ;

scalar_function_name : (id DOT)* id | LEFT | RIGHT | COALESCE | NULLIF ;

over_clause : OVER LR_BRACKET (PARTITION BY expression_list)? order_by_clause? RR_BRACKET ;

// sizes in a type stay literal (DECIMAL is no constant here)
data_type : id (LR_BRACKET (DECIMAL (COMMA DECIMAL)? | id) RR_BRACKET)? ;

full_column_name : (id DOT)* id ;

constant : STRING | DECIMAL | FLOAT ;

id : ID | DOUBLE_QUOTE_ID | SQUARE_BRACKET_ID | APPLY | CAST | FIRST | NEXT | OFFSET | ONLY | PARTITION | ROW | ROWS | TIES ;

ADD : 'ADD' ;
ALL : 'ALL' ;
ALTER : 'ALTER' ;
AND : 'AND' ;
ANY : 'ANY' ;
AS : 'AS' ;
ASC : 'ASC' ;
AUTHORIZATION : 'AUTHORIZATION' ;
BACKUP : 'BACKUP' ;
BEGIN : 'BEGIN' ;
BETWEEN : 'BETWEEN' ;
BREAK : 'BREAK' ;
BROWSE : 'BROWSE' ;
BULK : 'BULK' ;
BY : 'BY' ;
CASCADE : 'CASCADE' ;
CASE : 'CASE' ;
CHECK : 'CHECK' ;
CHECKPOINT : 'CHECKPOINT' ;
CLOSE : 'CLOSE' ;
CLUSTERED : 'CLUSTERED' ;
COALESCE : 'COALESCE' ;
COLLATE : 'COLLATE' ;
COLUMN : 'COLUMN' ;
COMMIT : 'COMMIT' ;
COMPUTE : 'COMPUTE' ;
CONSTRAINT : 'CONSTRAINT' ;
CONTAINS : 'CONTAINS' ;
CONTAINSTABLE : 'CONTAINSTABLE' ;
CONTINUE : 'CONTINUE' ;
CONVERT : 'CONVERT' ;
CREATE : 'CREATE' ;
CROSS : 'CROSS' ;
CURRENT : 'CURRENT' ;
CURRENT_DATE : 'CURRENT_DATE' ;
CURRENT_TIME : 'CURRENT_TIME' ;
CURRENT_TIMESTAMP : 'CURRENT_TIMESTAMP' ;
CURRENT_USER : 'CURRENT_USER' ;
CURSOR : 'CURSOR' ;
DATABASE : 'DATABASE' ;
DBCC : 'DBCC' ;
DEALLOCATE : 'DEALLOCATE' ;
DECLARE : 'DECLARE' ;
DEFAULT : 'DEFAULT' ;
DELETE : 'DELETE' ;
DENY : 'DENY' ;
DESC : 'DESC' ;
DISK : 'DISK' ;
DISTINCT : 'DISTINCT' ;
DISTRIBUTED : 'DISTRIBUTED' ;
DOUBLE : 'DOUBLE' ;
DROP : 'DROP' ;
DUMP : 'DUMP' ;
ELSE : 'ELSE' ;
END : 'END' ;
ERRLVL : 'ERRLVL' ;
ESCAPE : 'ESCAPE' ;
EXCEPT : 'EXCEPT' ;
EXEC : 'EXEC' ;
EXECUTE : 'EXECUTE' ;
EXISTS : 'EXISTS' ;
EXIT : 'EXIT' ;
EXTERNAL : 'EXTERNAL' ;
FETCH : 'FETCH' ;
FILE : 'FILE' ;
FILLFACTOR : 'FILLFACTOR' ;
FOR : 'FOR' ;
FOREIGN : 'FOREIGN' ;
FREETEXT : 'FREETEXT' ;
FREETEXTTABLE : 'FREETEXTTABLE' ;
FROM : 'FROM' ;
FULL : 'FULL' ;
FUNCTION : 'FUNCTION' ;
GOTO : 'GOTO' ;
GRANT : 'GRANT' ;
GROUP : 'GROUP' ;
HAVING : 'HAVING' ;
HOLDLOCK : 'HOLDLOCK' ;
IDENTITY : 'IDENTITY' ;
IDENTITY_INSERT : 'IDENTITY_INSERT' ;
IDENTITYCOL : 'IDENTITYCOL' ;
IF : 'IF' ;
IN : 'IN' ;
INDEX : 'INDEX' ;
INNER : 'INNER' ;
INSERT : 'INSERT' ;
INTERSECT : 'INTERSECT' ;
INTO : 'INTO' ;
IS : 'IS' ;
JOIN : 'JOIN' ;
KEY : 'KEY' ;
KILL : 'KILL' ;
LEFT : 'LEFT' ;
LIKE : 'LIKE' ;
LINENO : 'LINENO' ;
LOAD : 'LOAD' ;
MERGE : 'MERGE' ;
NATIONAL : 'NATIONAL' ;
NOCHECK : 'NOCHECK' ;
NONCLUSTERED : 'NONCLUSTERED' ;
NOT : 'NOT' ;
NULL : 'NULL' ;
NULLIF : 'NULLIF' ;
OF : 'OF' ;
OFF : 'OFF' ;
OFFSETS : 'OFFSETS' ;
ON : 'ON' ;
OPEN : 'OPEN' ;
OPENDATASOURCE : 'OPENDATASOURCE' ;
OPENQUERY : 'OPENQUERY' ;
OPENROWSET : 'OPENROWSET' ;
OPENXML : 'OPENXML' ;
OPTION : 'OPTION' ;
OR : 'OR' ;
ORDER : 'ORDER' ;
OUTER : 'OUTER' ;
OVER : 'OVER' ;
PERCENT : 'PERCENT' ;
PIVOT : 'PIVOT' ;
PLAN : 'PLAN' ;
PRECISION : 'PRECISION' ;
PRIMARY : 'PRIMARY' ;
PRINT : 'PRINT' ;
PROC : 'PROC' ;
PROCEDURE : 'PROCEDURE' ;
PUBLIC : 'PUBLIC' ;
RAISERROR : 'RAISERROR' ;
READ : 'READ' ;
READTEXT : 'READTEXT' ;
RECONFIGURE : 'RECONFIGURE' ;
REFERENCES : 'REFERENCES' ;
REPLICATION : 'REPLICATION' ;
RESTORE : 'RESTORE' ;
RESTRICT : 'RESTRICT' ;
RETURN : 'RETURN' ;
REVERT : 'REVERT' ;
REVOKE : 'REVOKE' ;
RIGHT : 'RIGHT' ;
ROLLBACK : 'ROLLBACK' ;
ROWCOUNT : 'ROWCOUNT' ;
ROWGUIDCOL : 'ROWGUIDCOL' ;
RULE : 'RULE' ;
SAVE : 'SAVE' ;
SCHEMA : 'SCHEMA' ;
SECURITYAUDIT : 'SECURITYAUDIT' ;
SELECT : 'SELECT' ;
SEMANTICKEYPHRASETABLE : 'SEMANTICKEYPHRASETABLE' ;
SEMANTICSIMILARITYDETAILSTABLE : 'SEMANTICSIMILARITYDETAILSTABLE' ;
SEMANTICSIMILARITYTABLE : 'SEMANTICSIMILARITYTABLE' ;
SESSION_USER : 'SESSION_USER' ;
SET : 'SET' ;
SETUSER : 'SETUSER' ;
SHUTDOWN : 'SHUTDOWN' ;
SOME : 'SOME' ;
STATISTICS : 'STATISTICS' ;
SYSTEM_USER : 'SYSTEM_USER' ;
TABLE : 'TABLE' ;
TABLESAMPLE : 'TABLESAMPLE' ;
TEXTSIZE : 'TEXTSIZE' ;
THEN : 'THEN' ;
TO : 'TO' ;
TOP : 'TOP' ;
TRAN : 'TRAN' ;
TRANSACTION : 'TRANSACTION' ;
TRIGGER : 'TRIGGER' ;
TRUNCATE : 'TRUNCATE' ;
TRY_CONVERT : 'TRY_CONVERT' ;
TSEQUAL : 'TSEQUAL' ;
UNION : 'UNION' ;
UNIQUE : 'UNIQUE' ;
UNPIVOT : 'UNPIVOT' ;
UPDATE : 'UPDATE' ;
UPDATETEXT : 'UPDATETEXT' ;
USE : 'USE' ;
USER : 'USER' ;
VALUES : 'VALUES' ;
VARYING : 'VARYING' ;
VIEW : 'VIEW' ;
WAITFOR : 'WAITFOR' ;
WHEN : 'WHEN' ;
WHERE : 'WHERE' ;
WHILE : 'WHILE' ;
WITH : 'WITH' ;
WITHIN : 'WITHIN' ;
WRITETEXT : 'WRITETEXT' ;

APPLY : 'APPLY' ;
CAST : 'CAST' ;
FIRST : 'FIRST' ;
NEXT : 'NEXT' ;
OFFSET : 'OFFSET' ;
ONLY : 'ONLY' ;
PARTITION : 'PARTITION' ;
ROW : 'ROW' ;
ROWS : 'ROWS' ;
TIES : 'TIES' ;

LOCAL_ID : '@' [A-Z_$@#0-9\u0080-\uFFFF]+ ;
DECIMAL  : [0-9]+ ;
ID       : [A-Z_#\u0080-\uFFFF] [A-Z_#$@0-9\u0080-\uFFFF]* ;
STRING   : 'N'? '\'' (~'\'' | '\'\'')* '\'' ;
BINARY   : '0X' [0-9A-F]* ;
FLOAT    : [0-9]+ '.' [0-9]* EXPONENT? | '.' [0-9]+ EXPONENT? | [0-9]+ EXPONENT ;

COMMENT      : '/*' .*? '*/' -> channel(HIDDEN) ;
LINE_COMMENT : '--' ~[\r\n]* -> channel(HIDDEN) ;

DOUBLE_QUOTE_ID   : '"' ~'"'+ '"' ;
SQUARE_BRACKET_ID : '[' ~']'+ ']' ;
TRY_CAST_ID       : 'TRY_CAST' ;

EQUAL         : '=' ;
NOT_EQUAL     : '<>' | '!=' ;
GREATER_EQUAL : '>=' ;
LESS_EQUAL    : '<=' ;
NOT_LESS      : '!<' ;
NOT_GREATER   : '!>' ;
GREATER       : '>' ;
LESS          : '<' ;
DOT           : '.' ;
LR_BRACKET    : '(' ;
RR_BRACKET    : ')' ;
COMMA         : ',' ;
SEMI          : ';' ;
STAR          : '*' ;
DIVIDE        : '/' ;
MODULE        : '%' ;
PLUS          : '+' ;
MINUS         : '-' ;
BIT_NOT       : '~' ;
BIT_OR        : '|' ;
BIT_AND       : '&' ;
BIT_XOR       : '^' ;

SPACE : [ \t\r\n]+ -> channel(HIDDEN) ;

fragment EXPONENT : 'E' [+-]? [0-9]+ ;
