-- Part of the SQL Server stand-in: the T-SQL built-ins and implicit conversions that the reports use,
-- written as PostgreSQL definitions (schema public). TSqlRewriter.vb rewrites what no definition can do.

CREATE FUNCTION public.getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';

-- ISNULL(a, b) keeps the type of a; T-SQL turns '' into 0 or 1900-01-01 where a is a number or a date.
CREATE FUNCTION public.isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE FUNCTION public.isnull(integer, text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif(trim($2), '''')::integer, 0)';
CREATE FUNCTION public.isnull(numeric, text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif(trim($2), '''')::numeric, 0)';
CREATE FUNCTION public.isnull(timestamp, text) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, coalesce(nullif(trim($2), ''''), ''1900-01-01'')::timestamp)';

-- ISNULL of a bigint (count, sum of integers), numeric or integer with a number keeps the first type.
CREATE FUNCTION public.isnull(bigint, integer) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE FUNCTION public.isnull(numeric, integer) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE FUNCTION public.isnull(integer, integer) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';

-- ISNULL(a, 0) where a is no number: T-SQL turns the 0 into a's type (a varchar gives '0').
CREATE FUNCTION public.isnull(anyelement, integer) RETURNS anyelement LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
  IF $1 IS NOT NULL THEN RETURN $1; END IF;
  EXECUTE format('SELECT %L::%s', $2, pg_typeof($1)) INTO $0;
  RETURN $0;
END $$;

CREATE FUNCTION public.len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';

-- '+' joins text as in T-SQL.
CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

CREATE FUNCTION public.tsql_unit(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower($1)
    WHEN 'yy' THEN 'year' WHEN 'yyyy' THEN 'year' WHEN 'qq' THEN 'quarter' WHEN 'q' THEN 'quarter'
    WHEN 'mm' THEN 'month' WHEN 'm' THEN 'month' WHEN 'dd' THEN 'day' WHEN 'd' THEN 'day'
    WHEN 'wk' THEN 'week' WHEN 'ww' THEN 'week' WHEN 'dw' THEN 'weekday' WHEN 'dy' THEN 'dayofyear'
    WHEN 'y' THEN 'dayofyear' WHEN 'hh' THEN 'hour' WHEN 'mi' THEN 'minute' WHEN 'n' THEN 'minute'
    WHEN 'ss' THEN 'second' WHEN 's' THEN 'second' ELSE lower($1) END $$;

-- DATEDIFF counts the unit boundaries crossed between the two dates.
CREATE FUNCTION public.datediff(text, timestamp, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql_unit($1)
    WHEN 'year' THEN extract(year FROM $3)::int - extract(year FROM $2)::int
    WHEN 'quarter' THEN (extract(year FROM $3)::int * 4 + extract(quarter FROM $3)::int) - (extract(year FROM $2)::int * 4 + extract(quarter FROM $2)::int)
    WHEN 'month' THEN (extract(year FROM $3)::int * 12 + extract(month FROM $3)::int) - (extract(year FROM $2)::int * 12 + extract(month FROM $2)::int)
    WHEN 'week' THEN ((date_trunc('day', $3)::date - extract(dow FROM $3)::int) - (date_trunc('day', $2)::date - extract(dow FROM $2)::int)) / 7
    WHEN 'hour' THEN floor(extract(epoch FROM date_trunc('hour', $3) - date_trunc('hour', $2)) / 3600)::int
    WHEN 'minute' THEN floor(extract(epoch FROM date_trunc('minute', $3) - date_trunc('minute', $2)) / 60)::int
    WHEN 'second' THEN floor(extract(epoch FROM date_trunc('second', $3) - date_trunc('second', $2)))::int
    ELSE $3::date - $2::date END $$;

CREATE FUNCTION public.dateadd(text, numeric, timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql_unit($1)
    WHEN 'year' THEN $3 + make_interval(years => $2::int)
    WHEN 'quarter' THEN $3 + make_interval(months => 3 * $2::int)
    WHEN 'month' THEN $3 + make_interval(months => $2::int)
    WHEN 'week' THEN $3 + make_interval(weeks => $2::int)
    WHEN 'hour' THEN $3 + make_interval(hours => $2::int)
    WHEN 'minute' THEN $3 + make_interval(mins => $2::int)
    WHEN 'second' THEN $3 + make_interval(secs => $2)
    ELSE $3 + make_interval(days => $2::int) END $$;

CREATE FUNCTION public.datepart(text, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql_unit($1)
    WHEN 'weekday' THEN extract(dow FROM $2)::int + 1
    WHEN 'dayofyear' THEN extract(doy FROM $2)::int
    ELSE date_part(tsql_unit($1), $2)::int END $$;

CREATE FUNCTION public.datename(text, timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql_unit($1)
    WHEN 'month' THEN to_char($2, 'FMMonth')
    WHEN 'weekday' THEN to_char($2, 'FMDay')
    ELSE datepart($1, $2)::text END $$;

CREATE FUNCTION public.year(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM $1)::int';
CREATE FUNCTION public.month(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM $1)::int';

-- CONVERT(type, x, style) with the date styles the reports use: 103 dd/mm/yyyy, 3 dd/mm/yy.
CREATE FUNCTION public.tsql_convert(text, anyelement, integer) RETURNS text LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE fmt text := CASE $3 WHEN 3 THEN 'DD/MM/YY' ELSE 'DD/MM/YYYY' END;
BEGIN
  IF pg_typeof($2) IN ('timestamp without time zone'::regtype, 'date'::regtype) THEN
    IF $1 LIKE 'timestamp%' OR $1 = 'date' THEN RETURN $2::text; END IF;
    RETURN to_char($2::timestamp, fmt);
  END IF;
  IF $1 LIKE 'timestamp%' OR $1 = 'date' THEN
    RETURN to_timestamp($2::text, fmt)::timestamp::text;
  END IF;
  RETURN $2::text;
END $$;

-- Text to datetime as T-SQL converts it: an empty string is 1900-01-01, a time alone is that time on 1900-01-01.
CREATE FUNCTION public.tsql_datetime(text) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN btrim($1) = '' THEN '1900-01-01'::timestamp
    ELSE timestamp_in(textout(CASE WHEN $1 ~ '^\s*\d+:\d' THEN '1900-01-01 ' || $1 ELSE $1 END), 0, -1) END $$;
CREATE CAST (text AS timestamp) WITH FUNCTION public.tsql_datetime(text);
CREATE CAST (varchar AS timestamp) WITH FUNCTION public.tsql_datetime(text);

-- DATEDIFF with a string for its end date: T-SQL converts the string to datetime.
CREATE FUNCTION public.datediff(text, timestamp, text) RETURNS integer LANGUAGE sql STABLE AS 'SELECT datediff($1, $2, $3::timestamp)';

-- The key by which T-SQL compares a value with '': trailing spaces do not count, and '' as a date is
-- 1900-01-01. TSqlRewriter puts it round x in CASE x WHEN ''.
CREATE FUNCTION public.tsql_cmpkey(anyelement) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN pg_typeof($1) IN ('timestamp'::regtype, 'date'::regtype) AND $1::text IN ('1900-01-01 00:00:00', '1900-01-01')
    THEN '' ELSE rtrim($1::text) END $$;

-- Text compared with an integer is turned into an integer, as T-SQL does (int outranks varchar).
CREATE FUNCTION public.tsql_text_eq_int(text, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::integer = $2';
CREATE FUNCTION public.tsql_int_eq_text(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = $2::integer';
CREATE OPERATOR public.= (LEFTARG = text, RIGHTARG = integer, FUNCTION = tsql_text_eq_int);
CREATE OPERATOR public.= (LEFTARG = integer, RIGHTARG = text, FUNCTION = tsql_int_eq_text);

-- The value T-SQL makes of '' where the type of x is wanted: 1900-01-01 for a date, 0 for a number.
CREATE FUNCTION public.tsql_empty(anyelement) RETURNS anyelement LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
  IF pg_typeof($1) IN ('timestamp without time zone'::regtype, 'date'::regtype) THEN RETURN '1900-01-01'; END IF;
  IF pg_typeof($1) IN ('integer'::regtype, 'bigint'::regtype, 'numeric'::regtype, 'double precision'::regtype) THEN RETURN 0; END IF;
  RETURN '';
END $$;
