/*
 * Internal choice between a route given by the user and one found by search.
 */
namespace FenveDor
{
    internal enum RouteMethod
    {
        User,
        Search
    }
}
