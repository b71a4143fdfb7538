-- Example assets for the README: a Prague office with two computers, a server, a mail application
-- and a phone, their properties and relations, and a template folder "Office".
insert into tblClass (intClassId) values (7), (8), (9);
insert into tblDict (lintClassId, txtText) values (7, 'Mobile phone'), (8, 'Server'), (9, 'Application');
insert into tblKind (txtName, intKindCode) values ('Serial number', 1), ('Price', 2), ('Computer name', 3);

create function pg_temp.node(class int, name text, parent int) returns int language sql as $$
    select spCreateNodeFromTemplate(class, name, parent, null, 0, null) $$;
create function pg_temp.property(node int, kind text, value text) returns void language sql as $$
    insert into tblProperty (lintNodeId, lintKindId, txtValue) select node, intKindId, value from tblKind where txtName = kind $$;

select pg_temp.node(2, 'Office', 2);
select pg_temp.node(5, 'Computer', (select intNodeId from tblNode where txtName = 'Office'));
select pg_temp.node(7, 'Phone', (select intNodeId from tblNode where txtName = 'Office'));
select pg_temp.node(2, 'Prague', 1);
select pg_temp.node(5, 'PC-01', (select intNodeId from tblNode where txtName = 'Prague'));
select pg_temp.node(5, 'PC-02', (select intNodeId from tblNode where txtName = 'Prague'));
select pg_temp.node(8, 'SRV-01', (select intNodeId from tblNode where txtName = 'Prague'));
select pg_temp.node(9, 'Mail', (select intNodeId from tblNode where txtName = 'SRV-01'));
select pg_temp.node(7, 'Phone of Jiří', (select intNodeId from tblNode where txtName = 'Prague'));

select pg_temp.property(intNodeId, 'Serial number', 'SN-' || intNodeId), pg_temp.property(intNodeId, 'Computer name', lower(txtName))
    from tblNode where txtName in ('PC-01', 'PC-02');
select pg_temp.property(intNodeId, 'Price', '1200') from tblNode where txtName = 'PC-01';
select pg_temp.property(intNodeId, 'Serial number', 'IMEI-35') from tblNode where txtName = 'Phone of Jiří';

insert into NodeRelation (BeginNodeId, EndNodeId, NodeRelationTypeId)
    select b.intNodeId, e.intNodeId, t from (values ('PC-01', 'SRV-01', 2), ('SRV-01', 'Mail', 3), ('PC-02', 'PC-01', 1), ('Phone of Jiří', 'Mail', 2)) r(b, e, t)
        join tblNode b on b.txtName = r.b join tblNode e on e.txtName = r.e;
