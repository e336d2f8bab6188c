-- The tables that date_up reads. Dates are text as the masks give them, such as 1403/01/15.
CREATE TABLE daro (id int PRIMARY KEY, name nvarchar(100));
CREATE TABLE sabeghe (id int, mablagh bigint, date nvarchar(10));
