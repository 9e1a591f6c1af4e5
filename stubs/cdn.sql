-- STAND-IN for the sales system's SQL Server database (schema CDN), on PostgreSQL.
-- Only the tables and columns that the program names; isnull() and a text "+" let the
-- program's T-SQL run unchanged. Loaded by stubs/baza_start.sh; it clears and refills the data.
drop schema if exists cdn cascade;
create schema cdn;

create or replace function public.isnull(anyelement, anyelement) returns anyelement
    language sql immutable as 'select coalesce($1, $2)';
drop operator if exists public.+ (text, text);
create operator public.+ (leftarg = text, rightarg = text, function = textcat);

create table cdn.Magazyny (Mag_MagId int primary key, Mag_Symbol varchar(20));
create table cdn.TraNag (
    TrN_TrnID int primary key, TrN_NumerPelny varchar(40), TrN_DataDok date,
    TrN_Fiskalna smallint not null default 0, TrN_FiskalnaErr int, TrN_StatusString varchar(40),
    TrN_MagZrdId int, TrN_RazemBrutto numeric(15,2), TrN_Bufor smallint not null default 0,
    TrN_DekId int, TrN_Rodzaj int);
create table cdn.TraElem (
    TrE_TrnId int, TrE_TwrNazwa varchar(255), TrE_IloscJM numeric(15,4), TrE_IloscJMKW numeric(15,4),
    TrE_CenaPoRabacie numeric(15,2), TrE_Stawka numeric(5,2));
create table cdn.DetalStanTraNag (
    DSTrN_DSTrNID int primary key, DSTrN_NumerPelny varchar(40), DSTrN_DataDok date,
    DSTrN_Fiskalna smallint not null default 0, DSTrN_FiskalnaErr int, DSTrN_RazemBrutto numeric(15,2),
    DSTrN_Bufor smallint not null default 0);
create table cdn.DetalStanTraElem (
    DSTrE_DSTrNId int, DSTrE_TwrNazwa varchar(255), DSTrE_Ilosc numeric(15,4),
    DSTrE_CenaPoRabacie numeric(15,2), DSTrE_Stawka numeric(5,2));

insert into cdn.Magazyny values (1, 'MAG');
insert into cdn.TraNag (TrN_TrnID, TrN_NumerPelny, TrN_DataDok, TrN_Fiskalna, TrN_MagZrdId, TrN_RazemBrutto, TrN_Rodzaj) values
    (1, 'PA-1/26', '2026-12-01', 0, 1, 25.99, 2001),
    (2, 'PA-2/26', '2026-12-02', 0, 1, 4.50, 2001),
    (3, 'PA-3/26', '2026-11-20', 1, 1, 9.99, 2001),
    (4, 'PA-4/26', '2026-12-03', 0, 1, 5.00, 2001);
insert into cdn.TraElem values
    (1, 'Chleb', 2, 2, 3.50, 23), (1, 'Mleko 1l', 3, 3, 6.33, 8),
    (2, '', 1, 1, 4.50, 23),
    (3, 'Kawa', 1, 1, 9.99, 23);
insert into cdn.DetalStanTraNag (DSTrN_DSTrNID, DSTrN_NumerPelny, DSTrN_DataDok, DSTrN_RazemBrutto) values
    (1, 'PAD-1/26', '2026-12-04', 7.00);
insert into cdn.DetalStanTraElem values (1, 'Sok', 2, 3.50, 5);
