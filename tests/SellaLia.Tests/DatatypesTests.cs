/*
 * Checks that LRear_Axle_Valve's display name turns from "Only Rear Axle" to "Left Rear Axle" once
 * the found flag at index 5 is set.
 */
using SellaLia;
using Xunit;

public class DatatypesTests
{
    [Fact]
    public void Rear_axle_valve_is_named_by_whether_its_partner_is_on_the_bus()
    {
        var found = new bool[14];
        Assert.Equal("Only Rear Axle", Datatypes.ID_Name_Text(ID_types_e.LRear_Axle_Valve, found));
        found[5] = true;
        Assert.Equal("Left Rear Axle", Datatypes.ID_Name_Text(ID_types_e.LRear_Axle_Valve, found));
    }
}
